Imports System.Xml
''' <summary>
''' Tunnels of a design section: the cross-section shapes (TunnelSection with its generic outline
''' genericTunnelSection), the lining sections, the tunnel instances placed in a section with their
''' model regions and stage properties, and the finite element tunnel built from them.
''' </summary>
Module MOD_Tunnels

    ''' <summary>Shape types of TunnelSection.SHAPE_TYPE.</summary>
    Public Enum enumTunnelType
        Circular = 0
        Rectangular = 1
        HorseShoe = 2
        Oval = 3
        Generic = 4
    End Enum

    ''' <summary>Kinds of lining section (LiningSection.type).</summary>
    Public Enum lining_types
        reinforced_concrete = 0
        steelRibclass = 1
        steelplate = 2
        userdefined = 3
        sheetpile = 4
    End Enum

    ''' <summary>How a section of a 3D tunnel line meets its neighbour: intersec is the excavated outline (the region type MODEL_REGION_TYPE.Excavation), drawn between consecutive points.</summary>
    Public Enum TypeIntersection
        none = -1
        intersec = 0
    End Enum

    ''' <summary>What a region of a tunnel model stands for.</summary>
    Public Enum MODEL_REGION_TYPE
        Excavation = 0
        Headingstage = 1
        CutAndBraceBlock = 2
        ElasticSupport = 3
        Lining = 4
    End Enum

    ''' <summary>A point of a user polyline: a straight segment to (x, y), or an arc to (x, y) through (x2, y2) ("3points").</summary>
    Public Class userSegment
        Public x As Double
        Public y As Double
        Public x2 As Double
        Public y2 As Double
        Public type As String = "line"

        Public Sub New()
        End Sub
        Public Sub New(ByVal _x As Double, ByVal _y As Double)
            x = _x : y = _y
        End Sub
        Public Sub New(ByVal _x As Double, ByVal _y As Double, ByVal _x2 As Double, ByVal _y2 As Double, ByVal _type As String)
            x = _x : y = _y : x2 = _x2 : y2 = _y2 : type = _type
        End Sub
    End Class

    ''' <summary>A lining on a controllable segment: its name and the index of its lining section.</summary>
    Public Class segmentLining
        Public name As String
        Public SectionId As Integer

        Public Sub New()
        End Sub
        Public Sub New(ByVal _name As String, ByVal _SectionId As Integer)
            name = _name
            SectionId = _SectionId
        End Sub
        Public Function copyme() As segmentLining
            Return New segmentLining(name, SectionId)
        End Function
    End Class

    ''' <summary>A segment of the tunnel outline that carries linings.</summary>
    Public Class controlSegment
        Public actualsegment As New MeshPolySegment
        Public linings As New List(Of segmentLining)

        Public Function copyme() As controlSegment
            Dim c As New controlSegment
            c.actualsegment = CopyPolySegment(actualsegment)
            For Each l In linings
                c.linings.Add(l.copyme)
            Next
            Return c
        End Function
    End Class

    Friend Function CopyPolySegment(ByVal p As MeshPolySegment) As MeshPolySegment
        Dim c As New MeshPolySegment
        If p Is Nothing Then Return c
        For Each n In p.n
            c.n.Add(n.copyme)
        Next
        Return c
    End Function

    ''' <summary>Stage settings of a tunnel instance: partial deactivation of a model region, contraction (soil loss) and internal pressure at stage MyN.</summary>
    Public Class TunnelInstanceStageProperties
        Public MyN As Integer
        Public ModelArea As Integer
        Public hasPartialDeactivation As Boolean
        Public PercentDeactivation As Double
        Public hasActivateContraction As Boolean
        ''' <summary>Volume loss as a fraction (0.01 = 1 %).</summary>
        Public SoilLossPercent As Double
        Public hasInternalPressure As Boolean
        Public InternalPressure As Double
        Public TreatAsPermeable As Boolean
        Public DrawDownPercent As Double = 100
        Public ConsolidationTime As Double

        Public Function Clone() As TunnelInstanceStageProperties
            Return DirectCast(Me.MemberwiseClone, TunnelInstanceStageProperties)
        End Function
    End Class

    ''' <summary>A region of a tunnel model (excavation, heading, lining ...) with its outline and stage activity.</summary>
    Public Class TunnelModelRegion
        Public Name As String
        Public Type As Integer
        ''' <summary>0 excavated area, 1 unsupported, 2 liner.</summary>
        Public DescriptionType As Integer
        Public MatIndex As Integer
        Public outer As New PerimeterLine
        Public Cuts As New List(Of PerimeterLine)
        Public Active As New List(Of Boolean)

        Public Function IsActive(ByVal MyN As Integer) As Boolean
            If MyN < 0 Then Return False
            If MyN >= Active.Count Then
                If Active.Count = 0 Then Return True
                Return Active(Active.Count - 1)
            End If
            Return Active(MyN)
        End Function
        Private Sub SetRange(ByVal n1 As Integer, ByVal n2 As Integer, ByVal v As Boolean)
            If n2 < n1 Then Exit Sub
            While Active.Count <= n2
                Active.Add(If(Active.Count = 0, True, Active(Active.Count - 1)))
            End While
            For i = Math.Max(0, n1) To n2
                Active(i) = v
            Next
        End Sub
        Public Sub ActivateFromStage(ByVal n1 As Integer, ByVal n2 As Integer)
            SetRange(n1, n2, True)
        End Sub
        Public Sub DeactivateFromStage(ByVal n1 As Integer, ByVal n2 As Integer)
            SetRange(n1, n2, False)
        End Sub
        Public Function getYc() As Double
            Return outer.GetCentroidY
        End Function
        Public Function GetMinY() As Double
            Return outer.GetMinY
        End Function
        Public Function GetMaxY() As Double
            Return outer.GetMaxY
        End Function
        Public Function Clone() As TunnelModelRegion
            Dim c As New TunnelModelRegion
            c.Name = Name : c.Type = Type : c.DescriptionType = DescriptionType : c.MatIndex = MatIndex
            c.outer = outer.Clone
            For Each p In Cuts
                c.Cuts.Add(p.Clone)
            Next
            c.Active.AddRange(Active)
            Return c
        End Function
    End Class

    ''' <summary>A tunnel placed in a design section at (x, z), with the tag of its section, its model regions and stage properties.</summary>
    Public Class TunnelInstance
        Public Name As String
        Public Tag As String
        Public x As Double
        Public z As Double
        Public SectionTag As String
        Public Models As New List(Of TunnelModelRegion)
        Public StageParam As New List(Of TunnelInstanceStageProperties)
        Public ConsolidationParam As New List(Of TunnelInstanceStageProperties)
        ''' <summary>0 impermeable, 1 permeable at all stages, 2 permeable at the stages flagged in ConsolidationParam.</summary>
        Public WaterBoundaries As Integer
        Public Rinter As Boolean
        Public TunnelResults As New List(Of TunnelSegmentResults)
        Public calcSoilLoss As New List(Of Double)
        ''' <summary>Half widths of the outline left and right of x, set by GenerateRegions.</summary>
        Public XoffsetLeft As Double
        Public XoffsetRight As Double

        Public Function Clone(ByVal CopyTag As Boolean) As TunnelInstance
            Dim c As New TunnelInstance
            If CopyTag Then c.Tag = Tag
            c.Name = Name : c.x = x : c.z = z : c.SectionTag = SectionTag
            c.WaterBoundaries = WaterBoundaries : c.Rinter = Rinter
            c.XoffsetLeft = XoffsetLeft : c.XoffsetRight = XoffsetRight
            For Each M In Models
                c.Models.Add(M.Clone)
            Next
            For Each P In StageParam
                c.StageParam.Add(P.Clone)
            Next
            For Each P In ConsolidationParam
                c.ConsolidationParam.Add(P.Clone)
            Next
            c.calcSoilLoss.AddRange(calcSoilLoss)
            Return c
        End Function

        Private Function PolyToPerimeter(ByVal p As MeshPolySegment) As PerimeterLine
            Dim L As New PerimeterLine
            If p Is Nothing Then Return L
            For Each n In p.n
                L.pt.Add(New Dpoint With {.X = x + n.x, .Y = z + n.y})
            Next
            Return L
        End Function

        ''' <summary>
        ''' Builds the model regions at (x, z) from the section: region 0 the excavated outline
        ''' (DescriptionType 0), then each heading area of a subdivided section (DescriptionType 1),
        ''' then one region per lining of each controllable segment (DescriptionType 2, material the
        ''' lining section index; exterior segments Lining, interior ones CutAndBraceBlock). The
        ''' new regions are active at every stage.
        ''' </summary>
        Public Sub GenerateRegions(ByRef S As TunnelSection, ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection))
            Models.Clear()
            If S Is Nothing Then Exit Sub
            If S.GenericSection Is Nothing OrElse S.GenericSection.polysegmentEx Is Nothing OrElse S.GenericSection.polysegmentEx.n.Count < 3 Then
                UpdateAnalysisSection(S)
            End If
            Dim G As genericTunnelSection = S.GenericSection
            Dim ex As New TunnelModelRegion With {.Name = "Excavation", .Type = MODEL_REGION_TYPE.Excavation, .DescriptionType = 0}
            ex.outer = PolyToPerimeter(G.polysegmentEx)
            For Each p In G.polysegmentIn
                ex.Cuts.Add(PolyToPerimeter(p))
            Next
            Models.Add(ex)
            If G.Areas.Count > 1 Then
                For i = 0 To G.Areas.Count - 1
                    Dim h As New TunnelModelRegion With {.Name = "Heading " & (i + 1), .Type = MODEL_REGION_TYPE.Headingstage, .DescriptionType = 1}
                    h.outer = PolyToPerimeter(G.Areas(i))
                    Models.Add(h)
                Next
            End If
            For Each L In {G.ControlableSegmentsEx, G.ControlableSegmentsIn}
                For Each cs In L
                    For Each ln In cs.linings
                        ' linings of interior segments are the temporary supports between headings
                        Dim r As New TunnelModelRegion With {.Name = ln.name, .Type = If(L Is G.ControlableSegmentsIn, MODEL_REGION_TYPE.CutAndBraceBlock, MODEL_REGION_TYPE.Lining), .DescriptionType = 2, .MatIndex = ln.SectionId}
                        r.outer = PolyToPerimeter(cs.actualsegment)
                        Models.Add(r)
                    Next
                Next
            Next
            If ex.outer.pt.Count > 0 Then
                XoffsetLeft = x - ex.outer.GetMinX
                XoffsetRight = ex.outer.GetMaxX - x
            Else
                XoffsetLeft = 0 : XoffsetRight = 0
            End If
        End Sub
        Public Sub ActivateFromStage(ByVal n1 As Integer, ByVal n2 As Integer)
            For Each M In Models
                M.ActivateFromStage(n1, n2)
            Next
        End Sub
        Public Sub DeActivateFromStage(ByVal n1 As Integer, ByVal n2 As Integer)
            For Each M In Models
                M.DeactivateFromStage(n1, n2)
            Next
        End Sub
        Public Sub DeactivateFullForStage(ByVal MyN As Integer)
            DeActivateFromStage(MyN, MyN)
        End Sub
        Public Function IsActive(ByVal MyN As Integer) As Boolean
            For Each M In Models
                If M.IsActive(MyN) Then Return True
            Next
            Return False
        End Function
        Public Function GetLeftSideXoffset() As Double
            Return XoffsetLeft
        End Function
        Public Function GetRightSideXoffset() As Double
            Return XoffsetRight
        End Function
        ''' <summary>
        ''' The first crossing of segment (x0, y0)-(x1, y1) with the excavated outline, measured from
        ''' (x0, y0); incPort is set True when one is found, else the end point is returned.
        ''' </summary>
        Public Function getSegmentOuterLineIntersection(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByRef incPort As Boolean) As Dpoint
            incPort = False
            Dim best As Double = Double.MaxValue
            Dim R As New Dpoint With {.X = x1, .Y = y1}
            If Models.Count = 0 Then Return R
            Dim P As List(Of Dpoint) = Models(0).outer.pt
            Dim n As Integer = P.Count
            For i = 0 To n - 1
                Dim a As Dpoint = P(i), b As Dpoint = P((i + 1) Mod n)
                Dim d1x As Double = x1 - x0, d1y As Double = y1 - y0
                Dim d2x As Double = b.X - a.X, d2y As Double = b.Y - a.Y
                Dim den As Double = d1x * d2y - d1y * d2x
                If Math.Abs(den) < 0.000000000001 Then Continue For
                Dim t As Double = ((a.X - x0) * d2y - (a.Y - y0) * d2x) / den
                Dim u As Double = ((a.X - x0) * d1y - (a.Y - y0) * d1x) / den
                If t >= 0 AndAlso t <= 1 AndAlso u >= 0 AndAlso u <= 1 AndAlso t < best Then
                    best = t
                    R = New Dpoint With {.X = x0 + t * d1x, .Y = y0 + t * d1y}
                    incPort = True
                End If
            Next
            Return R
        End Function
        ''' <summary>The stage properties of stage MyN that set a volume loss (contraction); Nothing if none.</summary>
        Public Function ReturnApplicableVolumeLossStageProp(ByVal MyN As Integer) As TunnelInstanceStageProperties
            Dim R As TunnelInstanceStageProperties = Nothing
            For Each P In StageParam
                If P.MyN = MyN AndAlso P.hasActivateContraction Then
                    If R Is Nothing OrElse P.SoilLossPercent > R.SoilLossPercent Then R = P
                End If
            Next
            Return R
        End Function
        ''' <summary>The first stage (0 to nStages) at which the tunnel is active; -1 if never.</summary>
        Public Function GetFistStageActivated(ByVal nStages As Integer) As Integer
            For i = 0 To nStages
                If IsActive(i) Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Consolidation time from stage FirstStage up to stage MyN: the sum of the ConsolidationTime
        ''' of the stage properties (StageParam and ConsolidationParam) of those stages.
        ''' </summary>
        Public Function GetStageConsolidationTimeAtStage(ByVal FirstStage As Integer, ByVal MyN As Integer, ByRef DS As DesignSection, ByRef Sections As List(Of TunnelSection)) As Double
            If FirstStage < 0 Then Return 0
            Dim t As Double = 0
            For Each P In StageParam.Concat(ConsolidationParam)
                If P.MyN >= FirstStage AndAlso P.MyN <= MyN Then t += P.ConsolidationTime
            Next
            Return t
        End Function
        ''' <summary>Permeability of the tunnel section (0 while the tunnel is inactive or its section is missing).</summary>
        Public Function GetPermeabilityAtStage(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef Sections As List(Of TunnelSection)) As Double
            If Not IsActive(MyN) Then Return 0
            Dim S As TunnelSection = TunnelSection.ReturnBasedOnTag(SectionTag, Sections)
            If S Is Nothing Then Return 0
            Return S.Permeability
        End Function
        ''' <summary>True with WaterBoundaries 1, or with 2 when the consolidation properties of a stage up to MyN mark the tunnel permeable.</summary>
        Public Function TreatAsPermeable(ByVal MyN As Integer) As Boolean
            If Not IsActive(MyN) Then Return False
            Select Case WaterBoundaries
                Case 1 : Return True
                Case 2 : Return ConsolidationParam.Any(Function(P) P.TreatAsPermeable AndAlso P.MyN <= MyN)
            End Select
            Return False
        End Function
        ''' <summary>Drawdown (percent of the head at the tunnel) of the last permeable stage property up to MyN; 100 with WaterBoundaries 1.</summary>
        Public Function TreatAsPermeableDrawDownPercent(ByVal MyN As Integer) As Double
            Dim v As Double = If(WaterBoundaries = 1, 100.0#, 0.0#)
            Dim last As Integer = -1
            For Each P In ConsolidationParam
                If P.TreatAsPermeable AndAlso P.MyN <= MyN AndAlso P.MyN >= last Then
                    v = P.DrawDownPercent
                    last = P.MyN
                End If
            Next
            Return v
        End Function
        ''' <summary>Stage commands of the item menu: 0 activate from MyN, 1 deactivate from MyN, 2 activate at MyN only, 3 deactivate at MyN only.</summary>
        Public Sub Handle_ItemOptions(ByVal CommandType As Integer, ByVal MyN As Integer, ByVal nStageMax As Integer, ByVal SubItemIndex As Integer)
            Select Case CommandType
                Case 0 : ActivateFromStage(MyN, nStageMax)
                Case 1 : DeActivateFromStage(MyN, nStageMax)
                Case 2 : ActivateFromStage(MyN, MyN)
                Case 3 : DeActivateFromStage(MyN, MyN)
            End Select
        End Sub
        ''' <summary>The generic section of the tunnel section for the FE analysis (a copy; Nothing when the section is missing).</summary>
        Public Function getAnalysisSection(ByVal MyN As Integer, ByRef Sections As List(Of TunnelSection)) As genericTunnelSection
            Dim S As TunnelSection = TunnelSection.ReturnBasedOnTag(SectionTag, Sections)
            If S Is Nothing Then Return Nothing
            If S.GenericSection Is Nothing OrElse S.GenericSection.polysegmentEx.n.Count < 3 Then UpdateAnalysisSection(S)
            Return S.GenericSection.copyme
        End Function
    End Class

    ''' <summary>A tunnel cross-section: shape (enumTunnelType), dimensions, lining ids and the generic outline used in analysis.</summary>
    Public Class TunnelSection
        Public Name As String
        Public Tag As String
        Public SHAPE_TYPE As Integer
        ''' <summary>Width and height (rectangle, horseshoe).</summary>
        Public b As Double
        Public H As Double
        ''' <summary>Radius (circle), arch rise (horseshoe).</summary>
        Public r As Double
        ''' <summary>Horizontal and vertical semi-axes (oval).</summary>
        Public rH As Double
        Public rV As Double
        Public LiningId_base As Integer
        Public LiningId_wall As Integer
        Public LiningId_roof As Integer
        Public LiningId_final As Integer
        Public LiningId_Initial As Integer
        Public HAS_INITIAL_PROP As Boolean
        Public HAS_HOR_BASE As Boolean
        ''' <summary>Permeability of the lining (length/time).</summary>
        Public Permeability As Double
        Public GenericSection As New genericTunnelSection

        Public Shared NextTagNumber As Integer = 0

        Public Sub New()
        End Sub
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag Then Tag = GetNextTag()
        End Sub
        Public Shared Function GetNextTag() As String
            NextTagNumber += 1
            Return "TUNSEC_" & NextTagNumber
        End Function
        ''' <summary>A circular section of 3 m (10 ft) radius; rectangle and horseshoe 6 m by 5 m (20 ft by 15 ft); lining 0; concrete lining permeability 1e-10 m/s (3.3e-10 ft/s).</summary>
        Public Sub SetDefault(ByRef MyI As ProjectInformation)
            Dim US As Boolean = (MyI.UnitSystem = eUNIT_SYSTEM.US)
            SHAPE_TYPE = enumTunnelType.Circular
            r = If(US, 10.0#, 3.0#)
            b = If(US, 20.0#, 6.0#)
            H = If(US, 15.0#, 5.0#)
            rH = r
            rV = r * 0.8
            LiningId_base = 0 : LiningId_wall = 0 : LiningId_roof = 0 : LiningId_final = 0 : LiningId_Initial = 0
            HAS_INITIAL_PROP = False
            Permeability = If(US, 0.00000000033, 0.0000000001)
            If Name = "" Then Name = "Tunnel section"
        End Sub
        Public Function Clone(ByVal CopyTag As Boolean) As TunnelSection
            Dim c As TunnelSection = DirectCast(Me.MemberwiseClone, TunnelSection)
            c.Tag = If(CopyTag, Tag, GetNextTag())
            c.GenericSection = If(GenericSection Is Nothing, New genericTunnelSection, GenericSection.copyme)
            Return c
        End Function
        Public Shared Function ReturnBasedOnTag(ByVal Tag As String, ByRef L As List(Of TunnelSection)) As TunnelSection
            Dim i As Integer = ReturnIndexBasedOnTag(Tag, L)
            If i < 0 Then Return Nothing
            Return L(i)
        End Function
        Public Shared Function ReturnIndexBasedOnTag(ByVal Tag As String, ByRef L As List(Of TunnelSection)) As Integer
            If L Is Nothing Then Return -1
            For i = 0 To L.Count - 1
                If L(i).Tag = Tag Then Return i
            Next
            Return -1
        End Function
    End Class

    ''' <summary>The outline of a tunnel section for analysis: user polylines, controllable (lined) segments and areas.</summary>
    Public Class genericTunnelSection
        Public ExPolUser As New UserPolyline("exterior")
        Public IntPolUser As New List(Of UserPolyline)
        Public ControlableSegmentsEx As New List(Of controlSegment)
        Public ControlableSegmentsIn As New List(Of controlSegment)
        Public Areas As New List(Of MeshPolySegment)
        Public polysegmentEx As New MeshPolySegment
        Public polysegmentIn As New List(Of MeshPolySegment)
        ''' <summary>Largest dimension of the outline.</summary>
        Public Lmax As Double
        ''' <summary>True once the areas and controllable segments were built from the user polylines.</summary>
        Public SectionIsGenerated As Boolean

        ''' <summary>Centre (xc, yc) and scale that fit the controllable segments in a W by H window with a 10 % margin.</summary>
        Public Sub CalculateScaleControlSegs(ByRef xc As Double, ByRef yc As Double, ByRef scale As Double, ByVal W As Integer, ByVal H As Integer)
            Dim xmin As Double = Double.MaxValue, xmax As Double = Double.MinValue, ymin As Double = Double.MaxValue, ymax As Double = Double.MinValue
            For Each L In {ControlableSegmentsEx, ControlableSegmentsIn}
                For Each cs In L
                    For Each n In cs.actualsegment.n
                        xmin = Math.Min(xmin, n.x) : xmax = Math.Max(xmax, n.x)
                        ymin = Math.Min(ymin, n.y) : ymax = Math.Max(ymax, n.y)
                    Next
                Next
            Next
            If xmax < xmin Then xc = 0 : yc = 0 : scale = 1 : Exit Sub
            xc = (xmin + xmax) / 2
            yc = (ymin + ymax) / 2
            Dim dx As Double = Math.Max(xmax - xmin, 0.000001), dy As Double = Math.Max(ymax - ymin, 0.000001)
            scale = 0.9 * Math.Min(W / dx, H / dy)
        End Sub

        ''' <summary>
        ''' Points of a user polyline: straight segments, arcs through (x2, y2) ("3points") and arcs
        ''' of radius x2 turning left (any other type), each arc as 16 chords.
        ''' </summary>
        Public Shared Function UserPolylineToPoly(ByVal U As UserPolyline) As MeshPolySegment
            Dim p As New MeshPolySegment
            If U Is Nothing OrElse U.pointlist.Count = 0 Then Return p
            Dim id As Integer = 0
            p.n.Add(New MeshNode(id, U.pointlist(0).x, U.pointlist(0).y, 0))
            For k = 1 To U.pointlist.Count - 1
                Dim s As userSegment = U.pointlist(k)
                Dim x0 As Double = p.n(p.n.Count - 1).x, y0 As Double = p.n(p.n.Count - 1).y
                Dim typ As String = If(s.type, "line")
                Dim cx, cy, R As Double
                Dim isArc As Boolean = False
                If typ = "3points" Then
                    ' circle through (x0,y0), (x2,y2), (x,y)
                    Dim ax As Double = x0, ay As Double = y0, bx As Double = s.x2, by As Double = s.y2, qx As Double = s.x, qy As Double = s.y
                    Dim d As Double = 2 * (ax * (by - qy) + bx * (qy - ay) + qx * (ay - by))
                    If Math.Abs(d) > 0.000000001 Then
                        cx = ((ax * ax + ay * ay) * (by - qy) + (bx * bx + by * by) * (qy - ay) + (qx * qx + qy * qy) * (ay - by)) / d
                        cy = ((ax * ax + ay * ay) * (qx - bx) + (bx * bx + by * by) * (ax - qx) + (qx * qx + qy * qy) * (bx - ax)) / d
                        R = Math.Sqrt((ax - cx) ^ 2 + (ay - cy) ^ 2)
                        Dim a0 As Double = Math.Atan2(ay - cy, ax - cx), am As Double = Math.Atan2(by - cy, bx - cx), a1 As Double = Math.Atan2(qy - cy, qx - cx)
                        ' sweep from a0 to a1 passing am
                        Dim sw As Double = a1 - a0
                        Dim sm As Double = am - a0
                        While sw <= 0 : sw += 2 * Math.PI : End While
                        While sm <= 0 : sm += 2 * Math.PI : End While
                        If sm > sw Then sw -= 2 * Math.PI
                        For i = 1 To 16
                            Dim t As Double = a0 + sw * i / 16
                            id += 1
                            p.n.Add(New MeshNode(id, cx + R * Math.Cos(t), cy + R * Math.Sin(t), 0))
                        Next
                        isArc = True
                    End If
                ElseIf typ <> "line" AndAlso s.x2 > 0 Then
                    R = s.x2
                    Dim chx As Double = s.x - x0, chy As Double = s.y - y0
                    Dim c As Double = Math.Sqrt(chx * chx + chy * chy)
                    If c > 0 AndAlso c <= 2 * R + 0.000001 Then
                        Dim h As Double = Math.Sqrt(Math.Max(0, R * R - c * c / 4))
                        cx = x0 + chx / 2 - chy / c * h
                        cy = y0 + chy / 2 + chx / c * h
                        Dim a0 As Double = Math.Atan2(y0 - cy, x0 - cx), a1 As Double = Math.Atan2(s.y - cy, s.x - cx)
                        Dim sw As Double = a1 - a0
                        While sw <= 0 : sw += 2 * Math.PI : End While
                        For i = 1 To 16
                            Dim t As Double = a0 + sw * i / 16
                            id += 1
                            p.n.Add(New MeshNode(id, cx + R * Math.Cos(t), cy + R * Math.Sin(t), 0))
                        Next
                        isArc = True
                    End If
                End If
                If Not isArc Then
                    id += 1
                    p.n.Add(New MeshNode(id, s.x, s.y, 0))
                End If
            Next
            Return p
        End Function

        ''' <summary>
        ''' From the user polylines: the exterior outline (closed), the interior polylines, one
        ''' controllable segment per exterior and interior polyline (keeping the linings of those
        ''' already there), and the exterior as the single area.
        ''' </summary>
        Public Sub CreateExternalInternalPolys()
            polysegmentEx = UserPolylineToPoly(ExPolUser)
            If polysegmentEx.n.Count > 1 Then
                Dim f As MeshNode = polysegmentEx.n(0), l As MeshNode = polysegmentEx.n(polysegmentEx.n.Count - 1)
                If Math.Abs(f.x - l.x) > 0.000001 OrElse Math.Abs(f.y - l.y) > 0.000001 Then polysegmentEx.n.Add(f.copyme)
            End If
            polysegmentIn.Clear()
            For Each U In IntPolUser
                polysegmentIn.Add(UserPolylineToPoly(U))
            Next
            Dim oldEx As List(Of controlSegment) = ControlableSegmentsEx, oldIn As List(Of controlSegment) = ControlableSegmentsIn
            ControlableSegmentsEx = New List(Of controlSegment)
            ControlableSegmentsIn = New List(Of controlSegment)
            Dim cEx As New controlSegment With {.actualsegment = CopyPolySegment(polysegmentEx)}
            If oldEx.Count > 0 Then cEx.linings = oldEx(0).linings
            ControlableSegmentsEx.Add(cEx)
            For i = 0 To polysegmentIn.Count - 1
                Dim cIn As New controlSegment With {.actualsegment = CopyPolySegment(polysegmentIn(i))}
                If i < oldIn.Count Then cIn.linings = oldIn(i).linings
                ControlableSegmentsIn.Add(cIn)
            Next
            Areas.Clear()
            Areas.Add(CopyPolySegment(polysegmentEx))
            Lmax = 0
            For Each n In polysegmentEx.n
                Lmax = Math.Max(Lmax, Math.Sqrt(n.x * n.x + n.y * n.y))
            Next
            SectionIsGenerated = True
        End Sub

        ''' <summary>Clips a closed polygon to the band ylo &lt;= y &lt;= yhi.</summary>
        Private Shared Function ClipBand(ByVal P As List(Of MeshNode), ByVal ylo As Double, ByVal yhi As Double) As List(Of MeshNode)
            Dim R As List(Of MeshNode) = ClipHalf(P, ylo, True)
            Return ClipHalf(R, yhi, False)
        End Function
        Private Shared Function ClipHalf(ByVal P As List(Of MeshNode), ByVal y0 As Double, ByVal keepAbove As Boolean) As List(Of MeshNode)
            Dim R As New List(Of MeshNode)
            Dim n As Integer = P.Count
            If n = 0 Then Return R
            For i = 0 To n - 1
                Dim a As MeshNode = P(i), b As MeshNode = P((i + 1) Mod n)
                Dim ina As Boolean = If(keepAbove, a.y >= y0, a.y <= y0)
                Dim inb As Boolean = If(keepAbove, b.y >= y0, b.y <= y0)
                If ina Then R.Add(a.copyme)
                If ina <> inb AndAlso b.y <> a.y Then
                    Dim t As Double = (y0 - a.y) / (b.y - a.y)
                    R.Add(New MeshNode(0, a.x + t * (b.x - a.x), y0, 0))
                End If
            Next
            Return R
        End Function

        ''' <summary>
        ''' After the interior polylines (stage cuts) are drawn: rebuilds the interior polylines and
        ''' their controllable segments, splits the exterior outline into one controllable segment
        ''' between each pair of cut ends lying on it, and splits the exterior area into horizontal
        ''' bands at the mean level of each interior polyline (the excavation stages of the heading),
        ''' top band first. Linings of segments already there are dropped.
        ''' </summary>
        Public Sub SubdivideAreas()
            If polysegmentEx.n.Count < 3 Then CreateExternalInternalPolys()
            polysegmentIn.Clear()
            ControlableSegmentsIn = New List(Of controlSegment)
            Dim cutEnds As New List(Of MeshNode)
            For Each U In IntPolUser
                Dim pl As MeshPolySegment = UserPolylineToPoly(U)
                If pl.n.Count < 2 Then Continue For
                polysegmentIn.Add(pl)
                ControlableSegmentsIn.Add(New controlSegment With {.actualsegment = CopyPolySegment(pl)})
                cutEnds.Add(pl.n(0))
                cutEnds.Add(pl.n(pl.n.Count - 1))
            Next
            ControlableSegmentsEx = SplitClosedPolyAt(polysegmentEx, cutEnds)
            Dim P As New List(Of MeshNode)(polysegmentEx.n)
            If P.Count > 1 AndAlso P(0).x = P(P.Count - 1).x AndAlso P(0).y = P(P.Count - 1).y Then P.RemoveAt(P.Count - 1)
            Dim ymin As Double = P.Min(Function(q) q.y), ymax As Double = P.Max(Function(q) q.y)
            Dim levels As New List(Of Double)
            For Each pl In polysegmentIn
                If pl.n.Count = 0 Then Continue For
                Dim yl As Double = pl.n.Average(Function(q) q.y)
                If yl > ymin AndAlso yl < ymax Then levels.Add(yl)
            Next
            levels.Sort()
            levels.Reverse()
            Areas.Clear()
            Dim top As Double = ymax
            For Each yl In levels.Concat({ymin})
                Dim band As List(Of MeshNode) = ClipBand(P, yl, top)
                If band.Count >= 3 Then
                    Dim m As New MeshPolySegment
                    For i = 0 To band.Count - 1
                        band(i).id = i
                        m.n.Add(band(i))
                    Next
                    m.n.Add(band(0).copyme)
                    Areas.Add(m)
                End If
                top = yl
            Next
        End Sub

        ''' <summary>
        ''' The closed polyline P cut at the points of Q lying on it (within 1e-6 of the length),
        ''' as open pieces from cut to cut; the whole outline as one piece when none lies on it.
        ''' </summary>
        Private Shared Function SplitClosedPolyAt(ByVal P As MeshPolySegment, ByVal Q As List(Of MeshNode)) As List(Of controlSegment)
            Dim R As New List(Of controlSegment)
            Dim pts As New List(Of MeshNode)
            Dim isCut As New List(Of Boolean)
            Dim n As Integer = P.n.Count
            If n > 1 AndAlso Math.Abs(P.n(0).x - P.n(n - 1).x) < 0.000001 AndAlso Math.Abs(P.n(0).y - P.n(n - 1).y) < 0.000001 Then n -= 1
            For i = 0 To n - 1
                Dim a As MeshNode = P.n(i), b As MeshNode = P.n((i + 1) Mod n)
                pts.Add(a.copyme)
                isCut.Add(Q.Any(Function(c) Math.Abs(c.x - a.x) < 0.000001 AndAlso Math.Abs(c.y - a.y) < 0.000001))
                Dim dx As Double = b.x - a.x, dy As Double = b.y - a.y, L2 As Double = dx * dx + dy * dy
                If L2 <= 0 Then Continue For
                Dim onSeg = Q.Select(Function(c) New With {.q = c, .t = ((c.x - a.x) * dx + (c.y - a.y) * dy) / L2}).
                    Where(Function(o) o.t > 0.000001 AndAlso o.t < 1 - 0.000001 AndAlso Math.Abs((o.q.x - a.x) * dy - (o.q.y - a.y) * dx) / Math.Sqrt(L2) < 0.000001).
                    OrderBy(Function(o) o.t)
                For Each o In onSeg
                    pts.Add(New MeshNode(0, o.q.x, o.q.y, 0))
                    isCut.Add(True)
                Next
            Next
            Dim first As Integer = isCut.IndexOf(True)
            If first < 0 Then
                R.Add(New controlSegment With {.actualsegment = CopyPolySegment(P)})
                Return R
            End If
            Dim m As Integer = pts.Count
            Dim cur As New controlSegment
            cur.actualsegment.n.Add(pts(first).copyme)
            For k = 1 To m
                Dim j As Integer = (first + k) Mod m
                cur.actualsegment.n.Add(pts(j).copyme)
                If isCut(j) Then
                    R.Add(cur)
                    cur = New controlSegment
                    cur.actualsegment.n.Add(pts(j).copyme)
                End If
            Next
            For Each c In R
                For i = 0 To c.actualsegment.n.Count - 1
                    c.actualsegment.n(i).id = i
                Next
            Next
            Return R
        End Function

        ''' <summary>The crossing points of polylines p1 and p2 in the order along p2.</summary>
        Public Function getInterfaces(ByRef p1 As MeshPolySegment, ByRef p2 As MeshPolySegment) As List(Of MeshNode)
            Dim R As New List(Of MeshNode)
            If p1 Is Nothing OrElse p2 Is Nothing Then Return R
            For j = 0 To p2.n.Count - 2
                Dim c As MeshNode = p2.n(j), d As MeshNode = p2.n(j + 1)
                Dim found As New List(Of KeyValuePair(Of Double, MeshNode))
                For i = 0 To p1.n.Count - 2
                    Dim a As MeshNode = p1.n(i), b As MeshNode = p1.n(i + 1)
                    Dim d1x As Double = d.x - c.x, d1y As Double = d.y - c.y
                    Dim d2x As Double = b.x - a.x, d2y As Double = b.y - a.y
                    Dim den As Double = d1x * d2y - d1y * d2x
                    If Math.Abs(den) < 0.000000000001 Then Continue For
                    Dim t As Double = ((a.x - c.x) * d2y - (a.y - c.y) * d2x) / den
                    Dim u As Double = ((a.x - c.x) * d1y - (a.y - c.y) * d1x) / den
                    If t >= 0 AndAlso t <= 1 AndAlso u >= 0 AndAlso u <= 1 Then
                        Dim pN As New MeshNode(R.Count, c.x + t * d1x, c.y + t * d1y, 0)
                        If Not R.Any(Function(q) Math.Abs(q.x - pN.x) < 0.000001 AndAlso Math.Abs(q.y - pN.y) < 0.000001) AndAlso
                           Not found.Any(Function(q) Math.Abs(q.Value.x - pN.x) < 0.000001 AndAlso Math.Abs(q.Value.y - pN.y) < 0.000001) Then
                            found.Add(New KeyValuePair(Of Double, MeshNode)(t, pN))
                        End If
                    End If
                Next
                For Each kv In found.OrderBy(Function(q) q.Key)
                    kv.Value.id = R.Count
                    R.Add(kv.Value)
                Next
            Next
            Return R
        End Function

        Public Function copyme() As genericTunnelSection
            Dim c As New genericTunnelSection
            c.ExPolUser = New UserPolyline(ExPolUser.name)
            For Each s In ExPolUser.pointlist
                c.ExPolUser.pointlist.Add(New userSegment(s.x, s.y, s.x2, s.y2, s.type))
            Next
            For Each U In IntPolUser
                Dim u2 As New UserPolyline(U.name)
                For Each s In U.pointlist
                    u2.pointlist.Add(New userSegment(s.x, s.y, s.x2, s.y2, s.type))
                Next
                c.IntPolUser.Add(u2)
            Next
            For Each cs In ControlableSegmentsEx
                c.ControlableSegmentsEx.Add(cs.copyme)
            Next
            For Each cs In ControlableSegmentsIn
                c.ControlableSegmentsIn.Add(cs.copyme)
            Next
            For Each a In Areas
                c.Areas.Add(CopyPolySegment(a))
            Next
            c.polysegmentEx = CopyPolySegment(polysegmentEx)
            For Each p In polysegmentIn
                c.polysegmentIn.Add(CopyPolySegment(p))
            Next
            c.Lmax = Lmax
            c.SectionIsGenerated = SectionIsGenerated
            Return c
        End Function
    End Class

    ''' <summary>Steel rib of a lining: the beam and its offset x from the lining axis.</summary>
    Public Class LiningRib
        Public BM As SteelBeam
        Public x As Double
    End Class

    ''' <summary>Lattice girder of a lining.</summary>
    Public Class LatticeGirder
        Public type As Integer
        Public name As String
        Public MatId As Integer
        Public yc As Double
        Public d As Double
        Public B As Double
        Public H As Double
        Public S As Double
        Public theta As Double
        Public Ixx As Double
        Public Iyy As Double
        ''' <summary>Bars of the girder (d1, d2 rebars of the database) and the diameter d3 of the third bar (section dimension units).</summary>
        Public d1 As MOD_Concrete.Rebar
        Public d2 As MOD_Concrete.Rebar
        Public d3 As Double
    End Class

    ''' <summary>A lining section: name, type and the equivalent properties (thickness heq, area Aeq, inertia Ieq, modulus Eeq) per unit length.</summary>
    Public Class LiningSection
        ''' <summary>Values of type.</summary>
        Public Enum SectionType
            RiBrc = 0
            SteelRib = 1
            SteelPlate = 2
            UserDefined = 3
            SheetPile = 4
        End Enum
        Public name As String
        ''' <summary>0 reinforced concrete, 1 steel rib, 2 steel plate, 3 user defined.</summary>
        Public type As Integer
        Public heq As Double
        Public Aeq As Double
        Public Ieq As Double
        Public Eeq As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _name As String)
            name = _name
        End Sub
        Public Overridable Sub CalculatePropertieS()
        End Sub
        Public Overridable Function copyme() As LiningSection
            Return DirectCast(Me.MemberwiseClone, LiningSection)
        End Function
        ''' <summary>Modulus of material Index of a material list of the project in stress units (the list's E, UnitE, times ConvE; 0 when missing).</summary>
        Protected Shared Function MaterialE(ByVal L As Object, ByVal Index As Integer) As Double
            Try
                If L Is Nothing OrElse Index < 0 OrElse Index > L.GetUpperBound(0) Then Return 0
                Return CDbl(L(Index).E) * ConvE()
            Catch ex As Exception
                Return 0
            End Try
        End Function
        ''' <summary>Unit system of the open project (US when there is none).</summary>
        Protected Shared Function ProjectUnitSystem() As Integer
            Try
                Dim u As Integer = MOD_3D_Project.Project3D.GeneralInfo.UnitSystem
                Return If(u > 0, u, 1)
            Catch ex As Exception
                Return 1
            End Try
        End Function
        Protected Shared Function ConvE() As Double
            Dim c As Double = MOD_3D_Project.Project3D.GeneralInfo.ConvE
            Return If(c > 0, c, 1.0#)
        End Function
        Protected Shared Function ConvDX() As Double
            Dim c As Double = MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            Return If(c > 0, c, 1.0#)
        End Function

        ''' <summary>A strip of the lining 1 unit long: thickness heq high, scaled to the picture box, with its name.</summary>
        Public Overridable Sub draw2Dsection(ByRef pb As PictureBox, ByRef g As Graphics)
            If pb Is Nothing OrElse g Is Nothing Then Exit Sub
            g.Clear(Color.White)
            Dim W As Single = pb.Width * 0.8F
            Dim h As Single = CSng(Math.Max(4, Math.Min(pb.Height * 0.6, If(heq > 0, heq * W, pb.Height * 0.2))))
            Dim x0 As Single = pb.Width * 0.1F, y0 As Single = (pb.Height - h) / 2
            g.FillRectangle(Brushes.LightGray, x0, y0, W, h)
            g.DrawRectangle(Pens.Black, x0, y0, W, h)
            g.DrawString(If(name, ""), SystemFonts.DefaultFont, Brushes.Black, x0, 2)
        End Sub
        ''' <summary>The rib (steel beam) as an I shape scaled to the picture box.</summary>
        Public Overridable Sub draw2DsectionRib(ByRef pb As PictureBox, ByRef g As Graphics)
            If pb Is Nothing OrElse g Is Nothing Then Exit Sub
            g.Clear(Color.White)
            Dim Rb As LiningRib = Nothing
            If TypeOf Me Is reinforcedConcreteLining Then Rb = DirectCast(Me, reinforcedConcreteLining).rib
            If TypeOf Me Is steelRibClassLining Then Rb = DirectCast(Me, steelRibClassLining).rib
            If Rb Is Nothing OrElse Rb.BM.D <= 0 Then Exit Sub
            Dim sc As Single = CSng(0.8 * Math.Min(pb.Width / Math.Max(Rb.BM.bf, 0.000001), pb.Height / Rb.BM.D))
            Dim d As Single = CSng(Rb.BM.D * sc), bf As Single = CSng(Rb.BM.bf * sc), tf As Single = CSng(Math.Max(1, Rb.BM.tf * sc)), tw As Single = CSng(Math.Max(1, Rb.BM.tw * sc))
            Dim cx As Single = pb.Width / 2.0F, cy As Single = pb.Height / 2.0F
            g.FillRectangle(Brushes.SteelBlue, cx - bf / 2, cy - d / 2, bf, tf)
            g.FillRectangle(Brushes.SteelBlue, cx - bf / 2, cy + d / 2 - tf, bf, tf)
            g.FillRectangle(Brushes.SteelBlue, cx - tw / 2, cy - d / 2, tw, d)
        End Sub
        ''' <summary>A concrete section 1 unit wide and heq thick (section dimension units) of the lining, for the M-N envelope.</summary>
        Public Overridable Function getconcreteSection() As ConcreteSection
            Dim C As New ConcreteSection(ProjectUnitSystem())
            C.Name = If(name, "")
            C.H = heq / ConvDX()
            C.Bf = 1 / ConvDX()
            C.A = C.H * C.Bf
            C.Ixx = C.Bf * C.H ^ 3 / 12
            C.E = Eeq
            Return C
        End Function
    End Class

    Public Class reinforcedConcreteLining
        Inherits LiningSection
        Public tp As Double
        Public concId As Integer
        Public steelrebarId As Integer
        Public steellatticeid As Integer
        Public steelribid As Integer
        Public conventional As Boolean = True
        Public conventional2layer As Boolean
        Public hasLatticebeam As Boolean
        Public hasrib As Boolean
        Public HasSprayin As Boolean
        Public Ws As Double
        Public Wc As Double
        Public Srib As Double = 1
        Public LatticeBeam As New LatticeGirder
        Public rib As New LiningRib
        Public Reinforcement As New List(Of ReinforcementSet)
        Public intersec As Double
        Public Styp As Integer

        ''' <summary>A new lining has a two layer wire mesh (top, bottom) still to be given, as the lining editor loads and saves it.</summary>
        Public Sub New()
            type = 0
            conventional2layer = True
            Reinforcement.AddRange({New ReinforcementSet, New ReinforcementSet})
        End Sub
        Public Sub New(ByVal _name As String)
            Me.New()
            name = _name
        End Sub
        ''' <summary>A copy with its own reinforcement list.</summary>
        Public Overrides Function copyme() As LiningSection
            Dim c As reinforcedConcreteLining = DirectCast(MyBase.copyme, reinforcedConcreteLining)
            c.Reinforcement = New List(Of ReinforcementSet)(Reinforcement)
            Return c
        End Function
        Public Sub addReinrforcement(ByRef d As List(Of ReinforcementSet))
            Reinforcement.Clear()
            If d IsNot Nothing Then Reinforcement.AddRange(d)
        End Sub
        Public Function getWireMesh() As Object
            If Reinforcement.Count = 0 Then Return Nothing
            Return Reinforcement
        End Function
        Private Shared Function BarArea(ByVal R As MOD_Concrete.Rebar) As Double
            If R.Ast > 0 Then Return R.Ast
            Return Math.PI / 4 * R.D ^ 2
        End Function
        ''' <summary>Section kind from the flags: 0 concrete only, 1 lattice girders, 2 lattice girders in shotcrete, 3 ribs, 4 ribs in shotcrete.</summary>
        Public Sub calculateStyp()
            If hasLatticebeam Then
                Styp = If(HasSprayin, 2, 1)
            ElseIf hasrib Then
                Styp = If(HasSprayin, 4, 3)
            Else
                Styp = 0
            End If
        End Sub
        ''' <summary>
        ''' Per unit length of tunnel: concrete (and shotcrete) thickness Wc (+ Ws) with its modulus,
        ''' plus the ribs or lattice girders at spacing Srib transformed by the modular ratio.
        ''' </summary>
        Public Overrides Sub CalculatePropertieS()
            calculateStyp()
            Dim c As Double = ConvDX()
            Dim Ec As Double = MaterialE(MOD_3D_Project.Project3D.Concrete, concId)
            Dim t As Double = (Wc + If(HasSprayin, Ws, 0)) * c
            heq = t
            Aeq = t
            Ieq = t ^ 3 / 12
            Eeq = Ec
            Dim sp As Double = If(Srib > 0, Srib, 1)
            If hasrib Then
                Dim Es As Double = If(rib.BM.E > 0, rib.BM.E * ConvE(), MaterialE(MOD_3D_Project.Project3D.Steel, steelribid))
                Dim n As Double = If(Ec > 0, Es / Ec, 1)
                Aeq += n * rib.BM.A * c ^ 2 / sp
                Ieq += n * rib.BM.Ixx * c ^ 4 / sp
            ElseIf hasLatticebeam Then
                Dim Es As Double = MaterialE(MOD_3D_Project.Project3D.RebarSteel, steellatticeid)
                Dim n As Double = If(Ec > 0, Es / Ec, 1)
                Dim Ab As Double = (BarArea(LatticeBeam.d1) + BarArea(LatticeBeam.d2) + Math.PI / 4 * LatticeBeam.d3 ^ 2) * c ^ 2
                Dim S As Double = If(LatticeBeam.S > 0, LatticeBeam.S, sp)
                Aeq += n * Ab / S
                Ieq += n * LatticeBeam.Ixx * c ^ 4 / S
            End If
        End Sub
    End Class

    Public Class steelRibClassLining
        Inherits LiningSection
        Public rib As New LiningRib
        Public Srib As Double = 1
        Public steelribid As Integer
        Public HasLagging As Boolean
        Public lag As New TimberLagging
        Public LagPosition As Integer
        Public Lub As Double
        Public Lux As Double
        Public Luy As Double
        Public UnbracedLengthType As Integer

        Public Sub New()
            type = 1
        End Sub
        Public Sub New(ByVal _name As String)
            MyBase.New(_name)
            type = 1
        End Sub
        Public Sub calculateStyp()
            CalculatePropertieS()
        End Sub
        ''' <summary>Per unit length of tunnel: the rib section at spacing Srib (lagging carries no bending).</summary>
        Public Overrides Sub CalculatePropertieS()
            Dim c As Double = ConvDX()
            Dim sp As Double = If(Srib > 0, Srib, 1)
            heq = rib.BM.D * c
            Aeq = rib.BM.A * c ^ 2 / sp
            Ieq = rib.BM.Ixx * c ^ 4 / sp
            Eeq = If(rib.BM.E > 0, rib.BM.E * ConvE(), MaterialE(MOD_3D_Project.Project3D.Steel, steelribid))
        End Sub
    End Class

    Public Class steelplateLining
        Inherits LiningSection
        Public tp As Double
        Public steelId As Integer
        Public Sub New()
            type = 2
        End Sub
        Public Sub New(ByVal _name As String)
            MyBase.New(_name)
            type = 2
        End Sub
        ''' <summary>Per unit length of tunnel: a plate tp thick.</summary>
        Public Overrides Sub CalculatePropertieS()
            Dim t As Double = tp * ConvDX()
            heq = t
            Aeq = t
            Ieq = t ^ 3 / 12
            Eeq = MaterialE(MOD_3D_Project.Project3D.Steel, steelId)
        End Sub
    End Class

    Public Class UserDefinedLining
        Inherits LiningSection
        Public Sub New()
            type = 3
        End Sub
        Public Sub New(ByVal _name As String)
            MyBase.New(_name)
            type = 3
        End Sub
    End Class

    ''' <summary>A tunnel region positioned along a 3D line item: its outline and cuts in project coordinates.</summary>
    Public Class SectionForExtraction
        Public Type As Integer
        Public MatIndex As Integer
        Public outer As New PerimeterLine3D
        Public Cuts As New List(Of PerimeterLine3D)

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As Object, ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", CStr(ID))
            w.WriteElementString("Type", CStr(Type))
            w.WriteElementString("MatIndex", CStr(MatIndex))
            WritePerimeter3D(w, outer, "outer")
            For Each c In Cuts
                WritePerimeter3D(w, c, "cut")
            Next
            w.WriteEndElement()
        End Sub
        Private Shared Sub WritePerimeter3D(ByRef w As XmlWriter, ByVal P As PerimeterLine3D, ByVal GENNAME As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            For Each n In P.PT
                w.WriteStartElement("PT")
                w.WriteAttributeString("x", n.X.ToString(ic))
                w.WriteAttributeString("y", n.Y.ToString(ic))
                w.WriteAttributeString("z", n.Z.ToString(ic))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub
        Private Shared Function ReadPerimeter3D(ByVal x As XmlNode) As PerimeterLine3D
            Dim ic = Globalization.CultureInfo.InvariantCulture
            Dim P As New PerimeterLine3D
            For Each c As XmlNode In x.ChildNodes
                If c.LocalName = "PT" Then P.PT.Add(New Node3D With {.X = Double.Parse(c.Attributes("x").Value, ic), .Y = Double.Parse(c.Attributes("y").Value, ic), .Z = Double.Parse(c.Attributes("z").Value, ic)})
            Next
            Return P
        End Function
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Cuts.Clear()
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "Type" : Type = CInt(x.InnerText)
                    Case "MatIndex" : MatIndex = CInt(x.InnerText)
                    Case "outer" : outer = ReadPerimeter3D(x)
                    Case "cut" : Cuts.Add(ReadPerimeter3D(x))
                End Select
            Next
        End Sub
    End Class

    ''' <summary>Unit rates for tunnel cost estimates.</summary>
    Public Class TunnelCostEstimator
        Public CostPerExcavatedVolume As Double
        Public CostPerLiningVolume As Double
        Public CostPerLength As Double

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CostPerExcavatedVolume", CostPerExcavatedVolume.ToString(ic))
            w.WriteElementString("CostPerLiningVolume", CostPerLiningVolume.ToString(ic))
            w.WriteElementString("CostPerLength", CostPerLength.ToString(ic))
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "CostPerExcavatedVolume" : CostPerExcavatedVolume = Double.Parse(x.InnerText, ic)
                    Case "CostPerLiningVolume" : CostPerLiningVolume = Double.Parse(x.InnerText, ic)
                    Case "CostPerLength" : CostPerLength = Double.Parse(x.InnerText, ic)
                End Select
            Next
        End Sub
        ''' <summary>Cost of a tunnel length L with excavated area Aexc and lining area Alin (per unit length).</summary>
        Public Function ReturnCost(ByVal L As Double, ByVal Aexc As Double, ByVal Alin As Double) As Double
            Return L * (CostPerLength + Aexc * CostPerExcavatedVolume + Alin * CostPerLiningVolume)
        End Function
    End Class

    ''' <summary>Draws a generic tunnel section in a picture box.</summary>
    Public Class CADwindowTunnel
        Public Xc As Double
        Public Yc As Double
        Public Scale As Double = 1
        Public SelectedSegment As Integer = -1
        Public ControlableSegmentsEx As New List(Of controlSegment)
        Public ControlableSegmentsIn As New List(Of controlSegment)
        Public Dimensions As New List(Of CadDimension)

        ''' <summary>
        ''' Draws the controllable segments about (Xc, Yc) at Scale (pixels per length, y up, the
        ''' picture centre at (Xc, Yc)): exterior segments black, interior blue, SelectedSegment
        ''' (exterior then interior numbering) red and thick; then the dimensions.
        ''' </summary>
        Public Sub Draw(ByRef pb As PictureBox, ByRef g As Graphics)
            If pb Is Nothing OrElse g Is Nothing Then Exit Sub
            g.Clear(Color.White)
            Dim cx As Single = pb.Width / 2.0F, cy As Single = pb.Height / 2.0F
            Dim sc As Double = If(Scale > 0, Scale, 1)
            Dim idx As Integer = 0
            For Each L In {ControlableSegmentsEx, ControlableSegmentsIn}
                For Each cs In L
                    Dim pts() As PointF = cs.actualsegment.n.Select(Function(n) New PointF(CSng(cx + (n.x - Xc) * sc), CSng(cy - (n.y - Yc) * sc))).ToArray
                    If pts.Length > 1 Then
                        Dim sel As Boolean = (idx = SelectedSegment)
                        Using P As New Pen(If(sel, Color.Red, If(L Is ControlableSegmentsEx, Color.Black, Color.Blue)), If(sel, 3, 1))
                            g.DrawLines(P, pts)
                        End Using
                    End If
                    idx += 1
                Next
            Next
            For Each D In Dimensions
                Dim p1 As New PointF(CSng(cx + (D.x1 - Xc) * sc), CSng(cy - (D.y1 - Yc) * sc))
                Dim p2 As New PointF(CSng(cx + (D.x2 - Xc) * sc), CSng(cy - (D.y2 - Yc) * sc))
                g.DrawLine(Pens.Gray, p1, p2)
                g.DrawString(If(D.text, ""), SystemFonts.DefaultFont, Brushes.Gray, (p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
            Next
        End Sub
    End Class

    ''' <summary>The finite element tunnel built from a generic section at (x, z).</summary>
    Public Class GenericTunnel
        Inherits tunnel
        Public x As Double
        Public z As Double
        Public Section As genericTunnelSection
        Public WaterBoundaries() As Integer
        Public Permeability As Double

        Public Sub New(ByVal _x As Double, ByVal _z As Double, ByVal _section As genericTunnelSection, ByVal _active As Boolean, ByVal _rigidInterface As Boolean)
            x = _x
            z = _z
            Section = _section
            active = _active
            RigidInterface = _rigidInterface
        End Sub
        Friend Overrides Sub addFlowBoundaries(ByRef waterboundaries() As Integer, ByRef permeability As Double)
            Me.WaterBoundaries = waterboundaries
            Me.Permeability = permeability
        End Sub
    End Class

    ''' <summary>Polyline of n points on an ellipse of semi-axes a (x) and c (y) centred at the origin, closed.</summary>
    Private Function EllipsePoly(ByVal a As Double, ByVal c As Double, ByVal n As Integer) As MeshPolySegment
        Dim p As New MeshPolySegment
        For i = 0 To n - 1
            Dim t As Double = Math.PI / 2 - i / n * 2 * Math.PI
            p.n.Add(New MeshNode(i, a * Math.Cos(t), -c * Math.Sin(t), 0))
        Next
        p.n.Add(p.n(0).copyme)
        Return p
    End Function

    ''' <summary>
    ''' Builds the generic section of a circular section: the outline of radius r as 50 segments from
    ''' the invert, one controllable segment with the initial lining (when the section has one) and
    ''' the final lining.
    ''' </summary>
    Public Sub UpdateCircularAnalysisSection(ByRef o As TunnelSection)
        If o.r <= 0 Then Exit Sub
        Dim cs As New controlSegment
        cs.actualsegment = EllipsePoly(o.r, o.r, 50)
        If o.HAS_INITIAL_PROP Then cs.linings.Add(New segmentLining("Initial lining", o.LiningId_Initial))
        cs.linings.Add(New segmentLining("Final lining", o.LiningId_final))
        SetSingleSegmentSection(o, cs, o.r)
        o.GenericSection.ExPolUser.pointlist.Add(New userSegment(o.r, 0))
        o.GenericSection.ExPolUser.pointlist.Add(New userSegment(-o.r, 0, o.r, 0, "0"))
        o.GenericSection.ExPolUser.pointlist.Add(New userSegment(o.r, 0, o.r, 0, "0"))
    End Sub

    Private Sub SetSingleSegmentSection(ByRef o As TunnelSection, ByVal cs As controlSegment, ByVal Lmax As Double)
        o.GenericSection = New genericTunnelSection
        o.GenericSection.Lmax = Lmax
        o.GenericSection.ControlableSegmentsEx = New List(Of controlSegment) From {cs}
        Dim msp As MeshPolySegment = CopyPolySegment(cs.actualsegment)
        o.GenericSection.Areas.Add(msp)
        o.GenericSection.polysegmentEx = CopyPolySegment(msp)
        o.GenericSection.SectionIsGenerated = True
    End Sub

    ''' <summary>
    ''' Builds the generic section of any analytic shape (circle, rectangle, horseshoe, oval); a
    ''' generic (user) section is left as drawn. The rectangle and horseshoe are centred on x = 0
    ''' with the invert at y = 0, the circle and oval centred at the origin.
    ''' </summary>
    Public Sub UpdateAnalysisSection(ByRef o As TunnelSection)
        Select Case o.SHAPE_TYPE
            Case enumTunnelType.Circular
                UpdateCircularAnalysisSection(o)
            Case enumTunnelType.Oval
                If o.rH > 0 AndAlso o.rV > 0 Then
                    Dim cs As New controlSegment
                    cs.actualsegment = EllipsePoly(o.rH, o.rV, 50)
                    cs.linings.Add(New segmentLining("Wall lining", o.LiningId_wall))
                    SetSingleSegmentSection(o, cs, Math.Max(o.rH, o.rV))
                End If
            Case enumTunnelType.Rectangular
                If o.b > 0 AndAlso o.H > 0 Then
                    Dim cs As New controlSegment
                    Dim xs() As Double = {-o.b / 2, o.b / 2, o.b / 2, -o.b / 2, -o.b / 2}
                    Dim ys() As Double = {0, 0, o.H, o.H, 0}
                    For i = 0 To 4
                        cs.actualsegment.n.Add(New MeshNode(i Mod 4, xs(i), ys(i), 0))
                    Next
                    cs.linings.Add(New segmentLining("lining", o.LiningId_base))
                    SetSingleSegmentSection(o, cs, (o.b + o.H) / 2)
                End If
            Case enumTunnelType.HorseShoe
                If o.b > 0 AndAlso o.H > 0 AndAlso o.r > 0 Then
                    Dim cs As New controlSegment
                    Dim ra As Double = o.b ^ 2 / (8 * o.r) + o.r / 2
                    Dim yc As Double = o.H + o.r - ra
                    Dim al As Double = Math.PI / 2 - Math.Atan2(ra - o.r, o.b / 2)
                    cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2, 0, 0))
                    cs.actualsegment.n.Add(New MeshNode(1, o.b / 2, 0, 0))
                    For i = 0 To 15
                        Dim t As Double = (Math.PI / 2 - al) + i / 15 * 2 * al
                        cs.actualsegment.n.Add(New MeshNode(2 + i, ra * Math.Cos(t), yc + ra * Math.Sin(t), 0))
                    Next
                    cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2, 0, 0))
                    cs.linings.Add(New segmentLining("Lining", o.LiningId_base))
                    SetSingleSegmentSection(o, cs, Math.Min(o.b, o.H + o.r))
                End If
            Case Else
                If o.GenericSection IsNot Nothing AndAlso Not o.GenericSection.SectionIsGenerated Then o.GenericSection.CreateExternalInternalPolys()
        End Select
    End Sub

    ''' <summary>
    ''' Capacity checks of the tunnel linings at stage i from the FE results (TunnelResults of each
    ''' instance, one per lining section): per point the axial capacity Pcap = Aeq·f and moment
    ''' capacity McapL = McapR = f·Ieq/(heq/2), with f the allowable stress of the lining (0.45 fc of
    ''' its concrete, 0.6 of the steel strength for steel linings), and the stress check
    ''' |N|/Pcap + |M|/Mcap (also split in StressCheckP, StressCheckM; shear 1.5|Q|/Aeq over 0.4 f).
    ''' </summary>
    Public Sub Update_TunnelDesign(ByVal i As Integer, ByRef T As List(Of TunnelInstance), ByRef MyWall As WallInstance, ByRef MyB As Boring, ByVal UnitSystem As Integer, ByRef MySoils() As Soil, ByRef tempCode As General_SoilCode, ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseCustomLineMode As Boolean, ByRef ActA As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef P3 As Project3D_Deep)
        If T Is Nothing OrElse P3 Is Nothing Then Exit Sub
        For Each TI In T
            If TI.TunnelResults Is Nothing Then Continue For
            For Each R In TI.TunnelResults
                If R Is Nothing OrElse R.Mi Is Nothing Then Continue For
                If i > R.Mi.GetUpperBound(1) Then Continue For
                If R.sectionId < 0 OrElse R.sectionId >= P3.Linings.Count Then Continue For
                Dim L As LiningSection = P3.Linings(R.sectionId)
                L.CalculatePropertieS()
                Dim f As Double = AllowableStress(L, P3)
                Dim Pcap As Double = L.Aeq * f
                Dim Mcap As Double = If(L.heq > 0, f * L.Ieq / (L.heq / 2), 0)
                Dim Vcap As Double = 0.4 * f * L.Aeq / 1.5
                For j = 0 To R.Mi.GetUpperBound(0)
                    Dim N As Double = Math.Max(Math.Abs(R.Ni(j, i)), Math.Abs(R.Nj(j, i)))
                    Dim M As Double = Math.Max(Math.Abs(R.Mi(j, i)), Math.Abs(R.Mj(j, i)))
                    Dim Q As Double = Math.Max(Math.Abs(R.Qi(j, i)), Math.Abs(R.Qj(j, i)))
                    R.Pcap(j, i) = Pcap
                    R.McapL(j, i) = Mcap : R.McapR(j, i) = Mcap
                    R.VcapTOP(j, i) = Vcap : R.VcapBOT(j, i) = Vcap
                    R.StressCheckP(j, i) = If(Pcap > 0, N / Pcap, 0)
                    R.StressCheckM(j, i) = If(Mcap > 0, M / Mcap, 0)
                    R.StressCheckV(j, i) = If(Vcap > 0, Q / Vcap, 0)
                    R.StressCheck(j, i) = Math.Max(R.StressCheckP(j, i) + R.StressCheckM(j, i), R.StressCheckV(j, i))
                    R.StressCheckMax = Math.Max(R.StressCheckMax, R.StressCheck(j, i))
                Next
            Next
        Next
        tempECHO &= MySpaceS & "Tunnel lining capacity checks done for stage " & i & vbNewLine
    End Sub

    ''' <summary>Allowable stress of a lining: 0.45 fc of its concrete, or 0.6 of the strength (Fb) of its steel.</summary>
    Private Function AllowableStress(ByVal L As LiningSection, ByVal P3 As Project3D_Deep) As Double
        Try
            If TypeOf L Is reinforcedConcreteLining Then Return 0.45 * CDbl(CObj(P3.Concrete)(DirectCast(L, reinforcedConcreteLining).concId).Fc)
            If TypeOf L Is steelRibClassLining Then Return 0.6 * CDbl(CObj(P3.Steel)(DirectCast(L, steelRibClassLining).steelribid).Fb)
            If TypeOf L Is steelplateLining Then Return 0.6 * CDbl(CObj(P3.Steel)(DirectCast(L, steelplateLining).steelId).Fb)
        Catch ex As Exception
        End Try
        Return 0
    End Function


End Module
