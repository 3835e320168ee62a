' Stand-in for GMap.NET (GMap.NET, .WindowsForms, .MapProviders), a map control that can't be had: Web-Mercator screen <-> lat/lng at Position and Zoom, panning and wheel zoom, an empty background (no tiles, no network).

Namespace GMap.NET

    ''' <summary>A geographic point in degrees.</summary>
    Public Structure PointLatLng
        Public Sub New(lat As Double, lng As Double)
            Me.Lat = lat
            Me.Lng = lng
        End Sub
        Public Property Lat As Double
        Public Property Lng As Double

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{{Lat={0}, Lng={1}}}", Lat, Lng)
        End Function
    End Structure

    ''' <summary>A point in pixels.</summary>
    Public Structure GPoint
        Public Sub New(x As Long, y As Long)
            Me.X = x
            Me.Y = y
        End Sub
        Public Property X As Long
        Public Property Y As Long
    End Structure

    Public Enum MouseWheelZoomType
        ''' <summary>Zooms about the point under the mouse and moves that point to the centre.</summary>
        MousePositionAndCenter = 0
        ''' <summary>Zooms about the point under the mouse, which stays where it is.</summary>
        MousePositionWithoutCenter = 1
        ''' <summary>Zooms about the centre of the view.</summary>
        ViewCenter = 2
    End Enum

End Namespace

Namespace GMap.NET.MapProviders

    ''' <summary>A source of map tiles, known by name.</summary>
    Public Class GMapProvider
        Public Sub New(name As String, id As Guid)
            Me.Name = name
            Me.Id = id
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Id As Guid

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>The providers this machine has: only the empty one, since no tile server can be reached.</summary>
    Public NotInheritable Class GMapProviders
        Public Shared ReadOnly EmptyProvider As New GMapProvider("None", Guid.Empty)
        ''' <summary>
        ''' Holds the empty provider alone, whereas GMap.NET's GMapProviders.List holds every
        ''' provider the library ships, such as OpenStreetMap, so a lookup by any other name or id
        ''' gives Nothing here.
        ''' </summary>
        Public Shared ReadOnly List As New List(Of GMapProvider) From {EmptyProvider}

        Private Sub New()
        End Sub

        ''' <summary>The provider of that name, or Nothing when none is known.</summary>
        Public Shared Function TryGetProvider(name As String) As GMapProvider
            Return List.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Function TryGetProvider(id As Guid) As GMapProvider
            Return List.FirstOrDefault(Function(p) p.Id = id)
        End Function
    End Class

End Namespace

Namespace GMap.NET.WindowsForms

    Public Enum HelperLineOptions
        DontShow = 0
        ShowAlways = 1
        ShowOnModifierKey = 2
    End Enum

    Public Enum ScaleModes
        ''' <summary>Zoom keeps to whole levels.</summary>
        [Integer] = 0
        ''' <summary>Zoom may take any value between levels.</summary>
        Fractional = 1
    End Enum

    ''' <summary>
    ''' A map view: Position (lat/lng) sits at the centre of the control, Zoom sets the scale (the world is
    ''' 256 * 2^Zoom pixels wide, Web-Mercator) and Bearing turns the map clockwise by that many degrees.
    ''' No tiles are drawn: the background is BackColor, or EmptyTileColor where a tile provider is set.
    ''' </summary>
    Public Class GMapControl
        Inherits System.Windows.Forms.UserControl

        Private Const TileSize As Double = 256
        Private Const MaxLat As Double = 85.05112878

        Private _position As PointLatLng
        Private _zoom As Double
        Private _minZoom As Integer = 2
        Private _maxZoom As Integer = 17
        Private _scaleMode As ScaleModes = ScaleModes.Integer
        Private dragging As Boolean
        Private dragStart As System.Drawing.Point
        Private dragStartCenter As PointF
        Private mouseAt As System.Drawing.Point

        Public Sub New()
            DoubleBuffered = True
            SetStyle(System.Windows.Forms.ControlStyles.Selectable, True)
        End Sub

        Public Property MapProvider As MapProviders.GMapProvider
        Public Property DragButton As System.Windows.Forms.MouseButtons = System.Windows.Forms.MouseButtons.Right
        Public Property CanDragMap As Boolean = True
        Public Property EmptyTileColor As Color = Color.Navy
        ''' <summary>
        ''' GrayScaleMode and NegativeMode are only stored and never read, whereas GMap.NET uses
        ''' them to recolour the tile images; this stub draws no tiles.
        ''' </summary>
        Public Property GrayScaleMode As Boolean
        Public Property NegativeMode As Boolean
        ''' <summary>
        ''' MarkersEnabled, PolygonsEnabled and RoutesEnabled are only stored, since this stub keeps
        ''' no overlays, whereas GMap.NET uses them to show or hide the markers, polygons and routes
        ''' of its overlays.
        ''' </summary>
        Public Property MarkersEnabled As Boolean = True
        Public Property PolygonsEnabled As Boolean = True
        Public Property RoutesEnabled As Boolean = True
        ''' <summary>
        ''' Only stored: nothing is ever loaded here, so there is no tile load to retry, unlike
        ''' GMap.NET.
        ''' </summary>
        Public Property RetryLoadTile As Integer
        Public Property SelectedAreaFillColor As Color = Color.FromArgb(33, 65, 105, 225)
        Public Property MouseWheelZoomEnabled As Boolean = True
        Public Property MouseWheelZoomType As MouseWheelZoomType = MouseWheelZoomType.MousePositionAndCenter

        Private _showGrid As Boolean
        Public Property ShowTileGridLines As Boolean
            Get
                Return _showGrid
            End Get
            Set(value As Boolean)
                _showGrid = value
                Invalidate()
            End Set
        End Property

        Private _helper As HelperLineOptions
        Public Property HelperLineOption As HelperLineOptions
            Get
                Return _helper
            End Get
            Set(value As HelperLineOptions)
                _helper = value
                Invalidate()
            End Set
        End Property

        Private _bearing As Single
        ''' <summary>Degrees the map is turned clockwise (the compass direction shown at the top).</summary>
        Public Property Bearing As Single
            Get
                Return _bearing
            End Get
            Set(value As Single)
                _bearing = value
                Invalidate()
            End Set
        End Property

        Public Property Position As PointLatLng
            Get
                Return _position
            End Get
            Set(value As PointLatLng)
                _position = New PointLatLng(Math.Max(-MaxLat, Math.Min(MaxLat, value.Lat)), value.Lng)
                Invalidate()
            End Set
        End Property

        Public Property ScaleMode As ScaleModes
            Get
                Return _scaleMode
            End Get
            Set(value As ScaleModes)
                _scaleMode = value
                Zoom = _zoom
            End Set
        End Property

        Public Property MinZoom As Integer
            Get
                Return _minZoom
            End Get
            Set(value As Integer)
                _minZoom = value
            End Set
        End Property

        Public Property MaxZoom As Integer
            Get
                Return _maxZoom
            End Get
            Set(value As Integer)
                _maxZoom = value
            End Set
        End Property

        ''' <summary>Kept within MinZoom..MaxZoom, and whole in ScaleModes.Integer.</summary>
        Public Property Zoom As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                If _scaleMode = ScaleModes.Integer Then value = Math.Round(value)
                If value > _maxZoom Then value = _maxZoom
                If value < _minZoom Then value = _minZoom
                If value = _zoom Then Return
                _zoom = value
                Invalidate()
            End Set
        End Property

        ' ---- Web-Mercator: world pixel coordinates at the current zoom ----

        Private ReadOnly Property WorldSize As Double
            Get
                Return TileSize * Math.Pow(2, _zoom)
            End Get
        End Property

        Private Function ToWorld(p As PointLatLng) As PointD
            Dim lat As Double = Math.Max(-MaxLat, Math.Min(MaxLat, p.Lat)) * Math.PI / 180
            Dim s As Double = Math.Sin(lat)
            Dim x As Double = (p.Lng + 180) / 360
            Dim y As Double = 0.5 - Math.Log((1 + s) / (1 - s)) / (4 * Math.PI)
            Return New PointD(x * WorldSize, y * WorldSize)
        End Function

        Private Function FromWorld(x As Double, y As Double) As PointLatLng
            Dim lng As Double = x / WorldSize * 360 - 180
            Dim n As Double = Math.PI * (1 - 2 * y / WorldSize)
            Dim lat As Double = Math.Atan(Math.Sinh(n)) * 180 / Math.PI
            Return New PointLatLng(lat, lng)
        End Function

        ''' <summary>Screen offset from the control centre for a world offset from the map centre (map turned by Bearing).</summary>
        Private Function Turn(dx As Double, dy As Double, inverse As Boolean) As PointD
            If _bearing = 0 Then Return New PointD(dx, dy)
            Dim a As Double = _bearing * Math.PI / 180
            If inverse Then a = -a
            Return New PointD(dx * Math.Cos(a) + dy * Math.Sin(a), -dx * Math.Sin(a) + dy * Math.Cos(a))
        End Function

        ''' <summary>The lat/lng under the pixel (x, y) of the control.</summary>
        Public Function FromLocalToLatLng(x As Integer, y As Integer) As PointLatLng
            Dim c = ToWorld(_position)
            Dim d = Turn(x - Width / 2.0, y - Height / 2.0, True)
            Return FromWorld(c.X + d.X, c.Y + d.Y)
        End Function

        ''' <summary>The pixel of the control where the lat/lng lies.</summary>
        Public Function FromLatLngToLocal(point As PointLatLng) As GPoint
            Dim c = ToWorld(_position)
            Dim p = ToWorld(point)
            Dim d = Turn(p.X - c.X, p.Y - c.Y, False)
            Return New GPoint(CLng(Math.Round(d.X + Width / 2.0)), CLng(Math.Round(d.Y + Height / 2.0)))
        End Function

        ' ---- drawing and mouse ----

        Protected Overrides Sub OnPaintBackground(e As System.Windows.Forms.PaintEventArgs)
            ' The whole client area is filled with one colour, whereas GMap.NET fetches tiles from
            ' MapProvider over the network, draws them, and shows EmptyTileColor only where a tile
            ' is missing.
            Dim hasTiles As Boolean = MapProvider IsNot Nothing AndAlso MapProvider IsNot MapProviders.GMapProviders.EmptyProvider
            Using b As New SolidBrush(If(hasTiles, EmptyTileColor, BackColor))
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
            If _showGrid Then DrawTileGrid(e.Graphics)
            If _helper = HelperLineOptions.ShowAlways OrElse (_helper = HelperLineOptions.ShowOnModifierKey AndAlso (ModifierKeys And System.Windows.Forms.Keys.Shift) <> 0) Then
                e.Graphics.DrawLine(Pens.Blue, mouseAt.X, 0, mouseAt.X, Height)
                e.Graphics.DrawLine(Pens.Blue, 0, mouseAt.Y, Width, mouseAt.Y)
            End If
        End Sub

        Private Sub DrawTileGrid(g As Graphics)
            Dim c = ToWorld(_position)
            Dim state = g.Save()
            g.TranslateTransform(Width / 2.0F, Height / 2.0F)
            g.RotateTransform(-_bearing)
            Dim r As Double = Math.Sqrt(Width * Width + Height * Height) / 2 + TileSize
            Dim x0 As Double = Math.Floor((c.X - r) / TileSize) * TileSize
            Dim y0 As Double = Math.Floor((c.Y - r) / TileSize) * TileSize
            Dim x As Double = x0
            While x <= c.X + r
                g.DrawLine(Pens.Gray, CSng(x - c.X), CSng(-r), CSng(x - c.X), CSng(r))
                x += TileSize
            End While
            Dim y As Double = y0
            While y <= c.Y + r
                g.DrawLine(Pens.Gray, CSng(-r), CSng(y - c.Y), CSng(r), CSng(y - c.Y))
                y += TileSize
            End While
            g.Restore(state)
        End Sub

        Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Not Focused Then Focus()
            If CanDragMap AndAlso e.Button = DragButton Then
                dragging = True
                dragStart = e.Location
                Dim c = ToWorld(_position)
                dragStartCenter = New PointF(CSng(c.X), CSng(c.Y))
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            mouseAt = e.Location
            If dragging Then
                Dim d = Turn(e.X - dragStart.X, e.Y - dragStart.Y, True)
                _position = FromWorld(dragStartCenter.X - d.X, dragStartCenter.Y - d.Y)
                Invalidate()
            ElseIf _helper <> HelperLineOptions.DontShow Then
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)
            If dragging AndAlso e.Button = DragButton Then dragging = False
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)
            If MouseWheelZoomEnabled AndAlso e.Delta <> 0 Then
                Dim under = FromLocalToLatLng(e.X, e.Y)
                Dim before = _zoom
                Zoom = _zoom + If(e.Delta > 0, 1, -1)
                If _zoom <> before Then
                    Select Case MouseWheelZoomType
                        Case MouseWheelZoomType.MousePositionAndCenter
                            Position = under
                        Case MouseWheelZoomType.MousePositionWithoutCenter
                            ' moves the centre so that the point under the mouse stays under it
                            Dim p = ToWorld(under)
                            Dim d = Turn(e.X - Width / 2.0, e.Y - Height / 2.0, True)
                            Position = FromWorld(p.X - d.X, p.Y - d.Y)
                    End Select
                End If
            End If
            MyBase.OnMouseWheel(e)
        End Sub

        Private Structure PointD
            Public ReadOnly X As Double
            Public ReadOnly Y As Double
            Public Sub New(x As Double, y As Double)
                Me.X = x
                Me.Y = y
            End Sub
        End Structure
    End Class

End Namespace
