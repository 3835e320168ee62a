Imports System.Xml
''' <summary>
''' Subway and utility alignments drawn on the project plan: the alignment nodes with their
''' chainage, the stations along them, the construction sections (tunnel section per chainage
''' range), vertical-view items, and train track loads of a design section.
''' </summary>
Module MOD_SubwayAlignment

    ''' <summary>A node of an alignment: its plan point, ground elevation, shape of the next segment and chainage.</summary>
    Public Class AlignmentNode
        Public Point As New Node3D
        Public GroundEL As Double
        ''' <summary>0 straight, 1 curve.</summary>
        Public Shape As Integer
        Public StationX As Double

        Public Function Clone() As AlignmentNode
            Return New AlignmentNode With {.Point = Point.Clone, .GroundEL = GroundEL, .Shape = Shape, .StationX = StationX}
        End Function
    End Class

    ''' <summary>Two indexes selecting an item of an item (for example station Index2 of alignment Index1).</summary>
    Public Class PairItemSelection
        Public Index1 As Integer = -1
        Public Index2 As Integer = -1
    End Class

    ''' <summary>The tunnel section used along a chainage range of an alignment.</summary>
    Public Class SubwayConstructionSection
        Public Name As String
        Public StationFrom As Double
        Public StationTo As Double
        Public TUNNEL_SECTION_TAG As String
        Public ClearananceDoubleTunnels As Double
        ''' <summary>Index into the construction sequence list of the caller.</summary>
        Public SequenceIndex As Integer

        Public Function Clone() As SubwayConstructionSection
            Return DirectCast(Me.MemberwiseClone, SubwayConstructionSection)
        End Function

        ''' <summary>
        ''' The index of the section whose chainage range holds Station and whose sequence index is
        ''' listed in Sequence (all sections when Sequence is Nothing or empty); -1 if none.
        ''' </summary>
        Public Shared Function ReturnApplicableIndexAtStation(ByVal Station As Double, ByRef L As List(Of SubwayConstructionSection), ByRef Sequence As List(Of Integer)) As Integer
            If L Is Nothing Then Return -1
            For i = 0 To L.Count - 1
                Dim c As SubwayConstructionSection = L(i)
                If Station < Math.Min(c.StationFrom, c.StationTo) OrElse Station > Math.Max(c.StationFrom, c.StationTo) Then Continue For
                If Sequence Is Nothing OrElse Sequence.Count = 0 OrElse Sequence.Contains(c.SequenceIndex) Then Return i
            Next
            Return -1
        End Function
    End Class

    ''' <summary>A station (or shaft) template: its outline points, shape, size, reference point on the alignment and construction settings.</summary>
    Public Class StationTemplate
        Public Name As String
        Public Points As New List(Of AlignmentNode)
        Public PointOfRef As New Node3D
        Public AngleFromX As Double
        ''' <summary>0 rectangle, 1 circle, 2 polygon.</summary>
        Public GENERAL_SHAPE_TYPE As Integer
        Public Length As Double
        Public width As Double
        Public Radius As Double
        Public EL_BASE As Double
        Public StationLengthPosition As Double
        Public WALL_SECTION_TAG As String = ""
        Public TYPE_SUPPORT As Integer
        Public CONSTRUCTION_TYPE As Integer
        Public WALL_EMBED_TYPE As Integer
        Public Enum StationTemplRelationToTunnelingWorks
            innerTrack = 0
            independent = 1
        End Enum
        ''' <summary>innerTrack: the station splits the tunnel works; independent: it does not.</summary>
        Public RelationToTunnelingWorks As Integer
        Public MyDetect As New DetectionPath

        Public Sub New()
        End Sub
        ''' <summary>A station with its reference point at N.</summary>
        Public Sub New(ByVal N As Node3D)
            PointOfRef = N.Clone
            EL_BASE = N.Z
        End Sub

        Public Sub AddPoint(ByVal N As Node3D, ByVal Shape As Integer)
            Points.Add(New AlignmentNode With {.Point = N.Clone, .Shape = Shape})
        End Sub
        Public Sub removeLastPoint()
            If Points.Count > 0 Then Points.RemoveAt(Points.Count - 1)
        End Sub
        ''' <summary>A rectangle of length L along AngleFromX (radians from the plan X axis) from PointOfRef and width W centred on that line.</summary>
        Public Sub addRectangle(ByVal L As Double, ByVal W As Double)
            Points.Clear()
            Length = L : width = W
            Dim c As Double = Math.Cos(AngleFromX), sn As Double = Math.Sin(AngleFromX)
            Dim us() As Double = {0, L, L, 0}, ws() As Double = {-W / 2, -W / 2, W / 2, W / 2}
            For k = 0 To 3
                Points.Add(New AlignmentNode With {.Point = New Node3D With {.X = PointOfRef.X + us(k) * c - ws(k) * sn, .Y = PointOfRef.Y + us(k) * sn + ws(k) * c, .Z = PointOfRef.Z}})
            Next
        End Sub
        ''' <summary>A circle of radius R about PointOfRef as 24 points.</summary>
        Public Sub AddCircle(ByVal R As Double)
            Points.Clear()
            Radius = R
            For k = 0 To 23
                Dim t As Double = 2 * Math.PI * k / 24
                Points.Add(New AlignmentNode With {.Point = New Node3D With {.X = PointOfRef.X + R * Math.Cos(t), .Y = PointOfRef.Y + R * Math.Sin(t), .Z = PointOfRef.Z}, .Shape = 1})
            Next
        End Sub
        ''' <summary>The outline as a closed list of nodes (first repeated at the end); Nothing without points.</summary>
        Public Function GenerateNodes() As List(Of Node3D)
            If Points.Count = 0 Then Return Nothing
            Dim L As New List(Of Node3D)
            For Each p In Points
                L.Add(p.Point.Clone)
            Next
            L.Add(Points(0).Point.Clone)
            Return L
        End Function
        Public Function Clone() As StationTemplate
            Dim c As StationTemplate = DirectCast(Me.MemberwiseClone, StationTemplate)
            c.PointOfRef = PointOfRef.Clone
            c.Points = Points.Select(Function(p) p.Clone).ToList
            c.MyDetect = New DetectionPath
            Return c
        End Function
        ''' <summary>The outline with pen P; its path becomes the detection path.</summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As Object, Optional ByVal P As Pen = Nothing, Optional ByVal Xo As Double = 0, Optional ByVal Yo As Double = 0)
            If P Is Nothing Then P = Pens.DarkBlue
            Dim L As List(Of Node3D) = GenerateNodes()
            If L Is Nothing OrElse L.Count < 2 Then Exit Sub
            Dim xmin As Double = MyG.Xmin, ymax As Double = MyG.Ymax, sx As Double = MyG.ScaleX, sy As Double = MyG.ScaleY
            Dim pts() As PointF = L.Select(Function(n) New PointF(CSng(Xo + (n.X - xmin) * sx), CSng(Yo + (ymax - n.Y) * sy))).ToArray
            Dim GRP As New Drawing2D.GraphicsPath
            GRP.AddLines(pts)
            MyDetect.GRP = GRP
            g.DrawPath(P, GRP)
        End Sub
    End Class

    ''' <summary>An alignment (subway line or utility line) in plan with stations and construction sections.</summary>
    Public Class SubwayAlignment
        Public Name As String
        Public TAG As String
        Public Type As Integer
        Public Points As New List(Of AlignmentNode)
        Public Stations As New List(Of StationTemplate)
        Public ConstructionSections As New List(Of SubwayConstructionSection)
        Public GeoSectionTag As String = ""
        Public IsLocked As Boolean
        Public MyColor As Color = Color.DarkBlue
        Public MyDetect As New DetectionPath
        Public ExamineDisplacements As Boolean = True

        Public Sub New()
        End Sub
        Public Sub New(ByVal TAG As String)
            Me.TAG = TAG
        End Sub

        Public Sub AddPoint(ByVal N As Node3D, ByVal Shape As Integer)
            Points.Add(New AlignmentNode With {.Point = N.Clone, .Shape = Shape})
            SetStationXatPoints()
        End Sub
        Public Sub AddPoint(ByVal X As Double, ByVal Y As Double)
            AddPoint(New Node3D With {.X = X, .Y = Y}, 0)
        End Sub
        Public Sub removeLastPoint()
            If Points.Count > 0 Then Points.RemoveAt(Points.Count - 1)
        End Sub
        ''' <summary>Chainage of each node: the plan length along the alignment from the first node.</summary>
        Public Sub SetStationXatPoints()
            For i = 0 To Points.Count - 1
                If i = 0 Then
                    Points(i).StationX = 0
                Else
                    Points(i).StationX = Points(i - 1).StationX + Math.Sqrt((Points(i).Point.X - Points(i - 1).Point.X) ^ 2 + (Points(i).Point.Y - Points(i - 1).Point.Y) ^ 2)
                End If
            Next
        End Sub
        ''' <summary>The alignment path in plan: the node points; at a curve node (Shape 1) the corner is rounded by a parabola from the middle of the segment before to the middle of the segment after (8 chords).</summary>
        Public Function GenereratePathPointList() As List(Of Node3D)
            Dim L As New List(Of Node3D)
            Dim n As Integer = Points.Count
            For i = 0 To n - 1
                Dim P As Node3D = Points(i).Point
                If Points(i).Shape = 1 AndAlso i > 0 AndAlso i < n - 1 Then
                    Dim A As Node3D = Points(i - 1).Point, C As Node3D = Points(i + 1).Point
                    Dim m1 As New Node3D With {.X = (A.X + P.X) / 2, .Y = (A.Y + P.Y) / 2, .Z = (A.Z + P.Z) / 2}
                    Dim m2 As New Node3D With {.X = (C.X + P.X) / 2, .Y = (C.Y + P.Y) / 2, .Z = (C.Z + P.Z) / 2}
                    For k = 0 To 8
                        Dim t As Double = k / 8
                        Dim a1 As Double = (1 - t) ^ 2, b1 As Double = 2 * t * (1 - t), c1 As Double = t ^ 2
                        L.Add(New Node3D With {.X = a1 * m1.X + b1 * P.X + c1 * m2.X, .Y = a1 * m1.Y + b1 * P.Y + c1 * m2.Y, .Z = a1 * m1.Z + b1 * P.Z + c1 * m2.Z})
                    Next
                Else
                    L.Add(P.Clone)
                End If
            Next
            Return L
        End Function
        ''' <summary>
        ''' The path offset OffSet to the left (positive) of the alignment in plan, each point at the
        ''' elevation of its node (Z; the ground elevation GroundEL where Z is 0 and a ground level
        ''' is known).
        ''' </summary>
        Public Function GenerateFullPathPointListWithElevations(ByVal OffSet As Double) As List(Of Node3D)
            Dim L As List(Of Node3D) = GenereratePathPointList()
            If L.Count = 0 Then Return L
            Dim R As New List(Of Node3D)
            Dim sta As List(Of Double) = GenerateXpos(L)
            For i = 0 To L.Count - 1
                Dim dx As Double, dy As Double
                If L.Count = 1 Then
                    dx = 1 : dy = 0
                ElseIf i = 0 Then
                    dx = L(1).X - L(0).X : dy = L(1).Y - L(0).Y
                ElseIf i = L.Count - 1 Then
                    dx = L(i).X - L(i - 1).X : dy = L(i).Y - L(i - 1).Y
                Else
                    dx = L(i + 1).X - L(i - 1).X : dy = L(i + 1).Y - L(i - 1).Y
                End If
                Dim d As Double = Math.Sqrt(dx * dx + dy * dy)
                If d <= 0 Then d = 1 : dx = 1 : dy = 0
                Dim z As Double = L(i).Z
                If z = 0 AndAlso Points.Any(Function(p) p.GroundEL <> 0) Then z = GetQuickGroundElevation(sta(i))
                R.Add(New Node3D With {.X = L(i).X - OffSet * dy / d, .Y = L(i).Y + OffSet * dx / d, .Z = z})
            Next
            Return R
        End Function
        Public Function GetNodeStationAtProjection(ByRef N As Node3D) As Double
            Return GetNodeStationAtProjectionGeneral(N, GenereratePathPointList())
        End Function
        Public Function GetNodeStationAtProjection(ByRef N As Node3D, ByRef Path As List(Of Node3D)) As Double
            Return GetNodeStationAtProjectionGeneral(N, Path)
        End Function
        ''' <summary>Ground elevation at a chainage, linear between the nodes' GroundEL by their StationX.</summary>
        Public Function GetQuickGroundElevation(ByVal Station As Double) As Double
            If Points.Count = 0 Then Return 0
            SetStationXatPoints()
            If Station <= Points(0).StationX Then Return Points(0).GroundEL
            For i = 0 To Points.Count - 2
                If Station <= Points(i + 1).StationX Then
                    Dim dS As Double = Points(i + 1).StationX - Points(i).StationX
                    If dS <= 0 Then Return Points(i).GroundEL
                    Return Points(i).GroundEL + (Points(i + 1).GroundEL - Points(i).GroundEL) * (Station - Points(i).StationX) / dS
                End If
            Next
            Return Points(Points.Count - 1).GroundEL
        End Function
        ''' <summary>The chainage of each node of Path on the alignment.</summary>
        Public Function GenerateXpos(ByRef Path As List(Of Node3D)) As List(Of Double)
            Dim A As List(Of Node3D) = GenereratePathPointList()
            Dim R As New List(Of Double)
            For Each N In Path
                R.Add(GetNodeStationAtProjectionGeneral(N, A))
            Next
            Return R
        End Function
        Public Function GenerateNodes() As List(Of Node3D)
            Return GenereratePathPointList()
        End Function
        Public Function Clone(ByVal CopyTag As Boolean) As SubwayAlignment
            Dim c As SubwayAlignment = DirectCast(Me.MemberwiseClone, SubwayAlignment)
            If Not CopyTag Then c.TAG = Nothing
            c.Points = Points.Select(Function(p) p.Clone).ToList
            c.Stations = Stations.Select(Function(p) p.Clone).ToList
            c.ConstructionSections = ConstructionSections.Select(Function(p) p.Clone).ToList
            c.MyDetect = New DetectionPath
            Return c
        End Function
        ''' <summary>Indexes of the alignments whose path lies under (X, Y); each one's IsSelected follows, and SelectedItemChanged is set when any changed.</summary>
        Public Shared Function ListOfDetectedItems(ByVal X As Single, ByVal Y As Single, ByRef L As List(Of SubwayAlignment), ByRef SelectedItemChanged As Boolean) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i = 0 To L.Count - 1
                Dim hit As Boolean = L(i).MyDetect IsNot Nothing AndAlso L(i).MyDetect.IsDetected(X, Y)
                If hit <> L(i).MyDetect.IsSelected Then SelectedItemChanged = True
                L(i).MyDetect.IsSelected = hit
                If hit Then R.Add(i)
            Next
            Return R
        End Function
        ''' <summary>The stations (alignment index, station index) under (X, Y); only the first when FirstOnly.</summary>
        Public Shared Function ReturnDetectedStationIndex(ByVal X As Single, ByVal Y As Single, ByRef L As List(Of SubwayAlignment), ByRef SelectedItemChanged As Boolean, ByVal FirstOnly As Boolean) As List(Of PairItemSelection)
            Dim R As New List(Of PairItemSelection)
            If L Is Nothing Then Return R
            For i = 0 To L.Count - 1
                For j = 0 To L(i).Stations.Count - 1
                    Dim S As StationTemplate = L(i).Stations(j)
                    Dim hit As Boolean = S.MyDetect IsNot Nothing AndAlso S.MyDetect.IsDetected(X, Y) AndAlso Not (FirstOnly AndAlso R.Count > 0)
                    If hit <> S.MyDetect.IsSelected Then SelectedItemChanged = True
                    S.MyDetect.IsSelected = hit
                    If hit Then R.Add(New PairItemSelection With {.Index1 = i, .Index2 = j})
                Next
            Next
            Return R
        End Function
        ''' <summary>The chainage (plan length along Path from its start) of the projection of N on Path.</summary>
        Public Shared Function GetNodeStationAtProjectionGeneral(ByRef N As Node3D, ByRef Path As List(Of Node3D)) As Double
            If Path Is Nothing OrElse Path.Count = 0 Then Return 0
            If Path.Count = 1 Then Return 0
            Dim best As Double = Double.MaxValue, bestSta As Double = 0, acc As Double = 0
            For i = 0 To Path.Count - 2
                Dim ax As Double = Path(i).X, ay As Double = Path(i).Y
                Dim dx As Double = Path(i + 1).X - ax, dy As Double = Path(i + 1).Y - ay
                Dim L2 As Double = dx * dx + dy * dy
                Dim t As Double = 0
                If L2 > 0 Then t = Math.Max(0, Math.Min(1, ((N.X - ax) * dx + (N.Y - ay) * dy) / L2))
                Dim px As Double = ax + t * dx, py As Double = ay + t * dy
                Dim d As Double = (N.X - px) ^ 2 + (N.Y - py) ^ 2
                If d < best Then best = d : bestSta = acc + t * Math.Sqrt(L2)
                acc += Math.Sqrt(L2)
            Next
            Return bestSta
        End Function
        ''' <summary>The path (its outline becomes the detection path), the nodes (SelectedPoint larger) and the stations.</summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As Object, ByRef P As Pen, ByRef SelectedPoint As Integer, Optional ByVal Xo As Double = 0, Optional ByVal Yo As Double = 0)
            Dim L As List(Of Node3D) = GenereratePathPointList()
            If L.Count = 0 Then Exit Sub
            Dim xmin As Double = MyG.Xmin, ymax As Double = MyG.Ymax, sx As Double = MyG.ScaleX, sy As Double = MyG.ScaleY
            Dim pts() As PointF = L.Select(Function(n) New PointF(CSng(Xo + (n.X - xmin) * sx), CSng(Yo + (ymax - n.Y) * sy))).ToArray
            If pts.Length > 1 Then
                Dim GRP As New Drawing2D.GraphicsPath
                GRP.AddLines(pts)
                MyDetect.GRP = GRP
                g.DrawPath(P, GRP)
            End If
            For i = 0 To Points.Count - 1
                Dim q As New PointF(CSng(Xo + (Points(i).Point.X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Points(i).Point.Y) * MyG.ScaleY))
                Dim r As Single = If(i = SelectedPoint, 5.0F, 3.0F)
                g.FillEllipse(Brushes.Blue, q.X - r, q.Y - r, 2 * r, 2 * r)
            Next
            For Each S In Stations
                S.Draw(g, MyG, P, Xo, Yo)
            Next
        End Sub
    End Class

    ''' <summary>An item of the vertical (chainage) view of an alignment: a tunnel or station between chainages Xpos with top and bottom elevations.</summary>
    Public Class SubwayVerticalViewItem
        Public Name As String
        Public TYPE As Integer
        Public Xpos As New List(Of Double)
        Public TOPZ As New List(Of Double)
        Public BOTZ As New List(Of Double)
        Public MyLine As New NodePath3D
        Public TUNNEL_TAG As String
        Public STATION_TAG As String
        Public STATION_INDX As Integer = -1
    End Class

    ''' <summary>A train section type (axle loads and spacing).</summary>
    Public Class TrainSection
        Public TAG As String
        Public Name As String
        Public AxleLoad As Double
        Public AxleSpacing As Double
        Public NumberOfAxles As Integer
        Public TrackGauge As Double

        ''' <summary>Cooper E80 axles: 80 kip at 5 ft in US units, else 356 kN at 1.52 m; standard gauge.</summary>
        Public Sub SetUSstandard(ByVal UnitSystem As Integer)
            Name = "Cooper E80"
            NumberOfAxles = 4
            If UnitSystem = eUNIT_SYSTEM.US Then
                AxleLoad = 80 : AxleSpacing = 5 : TrackGauge = 4.708
            Else
                AxleLoad = 356 : AxleSpacing = 1.524 : TrackGauge = 1.435
            End If
        End Sub
    End Class

    ''' <summary>A train on a track of a TrainTrackLoad.</summary>
    Public Class TrainOnTrack
        ''' <summary>Offset of the track centre from the track load X, rail spacing (gauge) and the line load of each rail.</summary>
        Public X As Double
        Public Gauge As Double = 4.708
        Public F As Double
        Public TrainSectionTag As String

        ''' <summary>The two rail positions of this track for a track load at Xref.</summary>
        Public Function GetListOfTrackPositions(ByVal Xref As Double) As List(Of Double)
            Return New List(Of Double) From {Xref + X - Gauge / 2, Xref + X + Gauge / 2}
        End Function
    End Class

    ''' <summary>Train tracks beside a wall at elevation EL, optionally on an embankment, active per stage.</summary>
    Public Class TrainTrackLoad
        Public Trains As New List(Of TrainOnTrack)
        Public X As Double
        Public EL As Double
        Public IsActive() As Boolean = New Boolean() {True}
        Public HasEmbankment As Boolean
        Public EmbankBasePT() As NodePath3D = New NodePath3D() {New NodePath3D}
        Public EmbankTrain_DistributeToBase As Boolean
        Public gammaBallast As Double
        Public TrainLoadType As Integer
        Public LoadFactorArema As Double = 1
        Public EmbankmentLoadType As Integer

        ''' <summary>Activity (and embankment bases) for stages 0 to NS; kept values run on into added stages, else all active.</summary>
        Public Sub SetNumberOfStages(ByVal NS As Integer, ByVal KeepValues As Boolean)
            Dim n0 As Integer = If(IsActive Is Nothing, 0, IsActive.Length)
            Dim last As Boolean = If(n0 > 0, IsActive(n0 - 1), True)
            ReDim Preserve IsActive(NS)
            For i = If(KeepValues, n0, 0) To NS
                IsActive(i) = If(KeepValues, last, True)
            Next
            Dim m0 As Integer = If(EmbankBasePT Is Nothing, 0, EmbankBasePT.Length)
            ReDim Preserve EmbankBasePT(NS)
            For i = m0 To NS
                EmbankBasePT(i) = If(i > 0 AndAlso EmbankBasePT(i - 1) IsNot Nothing, EmbankBasePT(i - 1).Clone, New NodePath3D)
            Next
        End Sub
        Public Sub ActivateFrom(ByVal MyN As Integer)
            For i = 0 To IsActive.GetUpperBound(0)
                IsActive(i) = (i >= MyN)
            Next
        End Sub
        ''' <summary>Crest width and side slope (horizontal per vertical) of the embankment.</summary>
        Public CrestWidth As Double = 30
        Public SlopeH As Double = 2

        ''' <summary>Two tracks 14 ft (4.3 m) apart on a ballast embankment (crest 30 ft / 9 m, slopes 2H:1V, 120 pcf / 19 kN/m3), Cooper E80 rail loads.</summary>
        Public Sub SetDefatultDoubleTrackWithEmbankment(ByRef MyI As ProjectInformation)
            Dim US As Boolean = (MyI.UnitSystem = eUNIT_SYSTEM.US)
            Dim sp As Double = If(US, 14.0#, 4.3#)
            Trains.Clear()
            For Each dx In {-sp / 2, sp / 2}
                Dim T As New TrainOnTrack With {.X = dx, .Gauge = If(US, 4.708, 1.435)}
                ' axle load over the axle spacing, half to each rail
                T.F = If(US, 80.0# / 5.0# / 2, 356.0# / 1.524 / 2)
                Trains.Add(T)
            Next
            HasEmbankment = True
            CrestWidth = If(US, 30.0#, 9.0#)
            SlopeH = 2
            gammaBallast = If(US, 0.12, 19.0#) / If(MyI.ConvG > 0, MyI.ConvG, 1)
        End Sub
        ''' <summary>For every stage: the ground surface of the section under the embankment footprint (from toe to toe) as the embankment base.</summary>
        Public Sub SetEmbankmentBasePTSallStages(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim nS As Integer = DS.GetNumberOfStages
            If IsActive Is Nothing OrElse IsActive.Length <= nS Then SetNumberOfStages(nS, True)
            For n = 0 To nS
                Dim P As New NodePath3D
                Dim G0 As Double = Y_SurfaceGeneral(n, X, DS, P3)
                Dim half As Double = CrestWidth / 2 + Math.Max(0, EL - G0) * SlopeH
                For k = 0 To 20
                    Dim xk As Double = X - half + 2 * half * k / 20
                    P.PT.Add(New Node3D With {.X = xk, .Y = Y_SurfaceGeneral(n, xk, DS, P3)})
                Next
                EmbankBasePT(n) = P
            Next
        End Sub
        ''' <summary>Top of the embankment at X: the crest level EL within the crest, falling at the side slope beyond it, never below the base of stage MyN.</summary>
        Public Function TopEmbankmentElevAtX(ByVal Xv As Double, ByVal MyN As Integer) As Double
            Dim top As Double = EL - Math.Max(0, Math.Abs(Xv - X) - CrestWidth / 2) / If(SlopeH > 0, SlopeH, 1)
            If EmbankBasePT IsNot Nothing AndAlso EmbankBasePT.Length > 0 Then
                Dim P As NodePath3D = EmbankBasePT(Math.Max(0, Math.Min(MyN, EmbankBasePT.GetUpperBound(0))))
                If P IsNot Nothing AndAlso P.PT.Count > 0 Then
                    Dim xs() As Double = P.PT.Select(Function(q) q.X).ToArray, ys() As Double = P.PT.Select(Function(q) q.Y).ToArray
                    top = Math.Max(top, MOD_BuildingDamage.BuildingWallSettlementResults.InterpolateClamped(xs, ys, Xv))
                End If
            End If
            Return top
        End Function
    End Class

End Module
