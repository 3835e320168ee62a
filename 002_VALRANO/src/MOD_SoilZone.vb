' Models soil zones as closed polygons in a section, each active from a chosen stage and carrying
' soil and OCR changes that take effect at given stages. SetFromLine builds a zone, and the stage
' methods keep each zone's per-stage lists in step when stages are added, inserted or deleted.
' Draw paints the zone: the part below the ground line is filled with the stage's soil color, and
' the outline is stored in MyDetect so ReturnDetectedList can hit-test it later. ModifyBoring
' splices an active zone into a boring's layer list along a vertical line. Both classes round-trip
' through XML using element names shared by their write and read methods.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports VALRANO.calnotoCad

Module MOD_SoilZone

    ''' <summary>
    ''' A closed outline PT with per-stage activity (IsActive, indexed by stage) and a list of stage
    ''' property changes. xMin..yMax cache PT's bounding box and must be refreshed by SetMinMaxXY
    ''' whenever PT changes.
    ''' </summary>
    Public Class SoilZone
        Public Name As String
        Public PT As New List(Of Dpoint)
        Public IsActive As New List(Of Boolean)
        Public StageProperties As New List(Of SoilZoneStageProperties)
        Public MyDetect As New DetectionPath
        Public xMin As Double
        Public Xmax As Double
        Public yMin As Double
        Public yMax As Double
        ''' <summary>
        ''' Per-stage cache filled by SetSoilIndexesForAllStages, holding -1 for stages where the
        ''' zone is inactive.
        ''' </summary>
        Public SoilIndex As New List(Of Integer)
        ''' <summary>
        ''' Replaces the outline with the paired x/y coordinates and makes the zone active from
        ''' stage MyN through nST; for nST = 4 and MyN = 2, IsActive becomes F,F,T,T,T.
        ''' StageProperties is appended to, not cleared, so the new entry (soil MySoilIndx from
        ''' stage MyN) sits alongside any earlier ones.
        ''' </summary>
        Public Sub SetFromLine(ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            Dim N As Integer = UBound(x)
            PT.Clear()
            ' When Path_IsClockWise reports true the points are stored in reverse order; otherwise
            ' they are stored as given.
            If Path_IsClockWise(x, y) Then
                'points are already preaarated  to become clockwise
                If UBound(x) >= 0 Then
                    For i = UBound(x) To 0 Step -1
                        PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})

                    Next

                End If
            Else
                If UBound(x) >= 0 Then
                    For i = 0 To UBound(x)
                        PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})

                    Next

                End If

            End If
            
            ' ResetActive creates nST+1 False entries, then SetActive switches the range on; -1 is
            ' nonzero, so it means active.
            Call ResetActive(nST)
            Call SetActive(-1, MyN, nST)
            Dim Myst As New SoilZoneStageProperties
            Myst.SoilIndex = MySoilIndx
            Myst.MyStage = MyN
            StageProperties.Add(Myst)
            ' Bounds must follow PT because ModifyBoring uses them for its x-range test.
            Call SetMinMaxXY()

        End Sub


        ''' <summary>
        ''' Applies to every zone so all IsActive lists grow by one together.
        ''' </summary>
        Public Shared Sub AddStage(ByRef z As List(Of SoilZone))
            For Each ss As SoilZone In z
                ss.AddStage()
            Next
        End Sub

        ''' <summary>
        ''' The new stage inherits the activity of the last existing stage; an empty list starts
        ''' with True.
        ''' </summary>
        Public Sub AddStage()
            Dim N As Integer = IsActive.Count - 1
            If N >= 0 Then
                IsActive.Add(IsActive(N))
            Else
                IsActive.Add(True)
            End If
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef Z As List(Of SoilZone))
            For Each zz As SoilZone In Z
                zz.DeleteStage(MyN)

            Next
        End Sub

        ''' <summary>
        ''' Removes stage MyN's activity entry and shifts property changes at or after it down one,
        ''' so a change that started at the deleted stage now starts one stage earlier. For example,
        ''' deleting stage 2 moves entries at stages 2 and 5 to 1 and 4; the Math.Max clamp keeps a
        ''' stage-0 entry at 0.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            IsActive.RemoveAt(MyN)
            For Each st As SoilZoneStageProperties In StageProperties
                If st.MyStage >= MyN Then
                    st.MyStage -= 1
                    st.MyStage = Math.Max(st.MyStage, 0)
                End If
            Next
        End Sub

        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef z As List(Of SoilZone))
            For Each ss As SoilZone In z
                ss.InsertStage(MyN)

            Next
        End Sub
        ''' <summary>
        ''' Duplicates stage MyN's activity at MyN, pushing later entries up, so MyN must be an
        ''' existing index. Property changes strictly after MyN move up one; a change starting
        ''' exactly at MyN stays there.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            Dim v As Boolean = IsActive(MyN)
            IsActive.Insert(MyN, v)

            For Each st As SoilZoneStageProperties In StageProperties
                If st.MyStage > MyN Then
                    st.MyStage += 1
                End If
            Next
        End Sub
       
        ''' <summary>
        ''' Rewrites each stage's soil index as that index's position in ISL; the first match wins,
        ''' and an index not in ISL falls back to 1. With ISL = 5,3,8, a stored 3 becomes 1, 8
        ''' becomes 2 and 7 becomes 1. A Nothing ISL leaves everything unchanged.
        ''' </summary>
        Public Sub MatchSoilIndexes(ByRef ISL As List(Of Integer))
            For i = StageProperties.Count - 1 To 0 Step -1
                If ISL IsNot Nothing Then
                    Dim FoundFlag As Integer = 1
                    For j = 0 To ISL.Count - 1
                        If StageProperties(i).SoilIndex = ISL(j) Then

                            StageProperties(i).SoilIndex = j
                            ' Jumping past the fallback keeps the mapped value.
                            GoTo FOUNDIT
                        End If
                    Next
                    StageProperties(i).SoilIndex = 1

                End If
FOUNDIT:
            Next

        End Sub
        Public Sub ResetActive(ByRef nST As Integer)
            IsActive.Clear()
            For i = 0 To nST
                IsActive.Add(False)
            Next
        End Sub
        ''' <summary>
        ''' Sets stages MyN1..MyN2 to val &lt;&gt; 0; indexes past the end of the list are added by
        ''' appending rather than by index.
        ''' </summary>
        Public Sub SetActive(ByRef val As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            Dim Nn As Integer = IsActive.Count - 1
            For i = MyN1 To MyN2
                If i <= Nn Then
                    IsActive(i) = (val <> 0)
                Else
                    IsActive.Add((val <> 0))
                End If

            Next

        End Sub
        ''' <summary>
        ''' Copies points, activity, bounds, cached soil indexes and stage properties into new
        ''' objects, so edits to the clone leave this zone untouched. The clone gets its own new
        ''' DetectionPath, which Draw fills.
        ''' </summary>
        Public Function Clone() As SoilZone
            Clone = New SoilZone
            Clone.Name = Name
            For Each p As Dpoint In PT
                Clone.PT.Add(New Dpoint With {.X = p.X, .Y = p.Y})
            Next
            For Each p As Boolean In IsActive
                Clone.IsActive.Add(p)
            Next
            Clone.Xmax = Xmax
            Clone.xMin = xMin
            Clone.yMax = yMax
            Clone.yMin = yMin
            For Each si As Integer In SoilIndex
                Clone.SoilIndex.Add(si)
            Next
            For Each st As SoilZoneStageProperties In StageProperties
                Clone.StageProperties.Add(st.Clone)

            Next

        End Function

        ''' <summary>
        ''' Shifts every vertex, then recomputes the bounds.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DY As Double)
            For Each p As Dpoint In PT
                p.X += DX
                p.Y += DY

            Next
            Call SetMinMaxXY()

        End Sub
        Public Shared Sub ModifyUnits(ByRef U As UnitConversion, ByRef z As List(Of SoilZone))

            For Each iz As SoilZone In z
                Call iz.ModifyUnits(U)

            Next

        End Sub
        ''' <summary>
        ''' Scales coordinates and the cached bounds by the length factor U.L; the bounds are scaled
        ''' directly rather than recomputed.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion)
            For Each p As Dpoint In PT
                p.X *= U.L
                p.Y *= U.L

            Next
            xMin *= U.L
            yMax *= U.L
            Xmax *= U.L
            yMin *= U.L

        End Sub

        ''' <summary>
        ''' Draws the zone for stage MyN. An inactive zone is outlined dash-dot-dot in black. An
        ''' active zone is outlined dashed in light gray, and the part of it clipped by
        ''' ReturnDrawingPath against the ground line Xground/Yground is filled with its soil color
        ''' for that stage and outlined dashed in black.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                        ByRef Xo As Double, ByRef Yo As Double, ByRef MySoils() As Soil,
                         ByRef ShowTransparentB As Boolean, TRANLEVEL As Double,
                        ByRef Xground() As Double, ByRef Yground() As Double)

            Dim IsActiveCurrent As Boolean = GetActiveState(MyN)
            If PT.Count > 0 Then
                'draw the outline of the zone
                Dim GPP As New GraphicsPath
                Dim MyP(PT.Count - 1) As PointF
                For J = 0 To PT.Count - 1
                    ' World to screen: x runs right from MyG.Xmin, and y is flipped from MyG.Ymax
                    ' so higher elevations draw higher. With Xo = 50, Xmin = 0 and ScaleX = 10, a
                    ' point at X = 3 lands at 80.
                    MyP(J).X = CSng(Xo + (PT(J).X - MyG.Xmin) * MyG.ScaleX)
                    MyP(J).Y = CSng(Yo + (MyG.Ymax - PT(J).Y) * MyG.ScaleY)

                Next
                Call GPP.AddLines(MyP)
                Call GPP.CloseFigure()
                Dim MyPen As New Pen(Color.Black)

                MyPen.DashStyle = Drawing2D.DashStyle.Dash

                If Not IsActiveCurrent Then

                    MyPen.DashStyle = Drawing2D.DashStyle.DashDotDot
                    Call g.DrawPath(MyPen, GPP)
                Else

                    Dim MySoilIndex As Integer
                    Dim MyOCR As Double
                    MySoilIndex = GetSoilIndexAtStage(MyN, MyOCR)

                    Dim Mx As List(Of Dpoint) = ReturnDrawingPath(Xground, Yground, PT)

                    Dim MyPen2 As New Pen(Color.LightGray)
                    MyPen2.DashStyle = Drawing2D.DashStyle.Dash
                    Call g.DrawPath(MyPen2, GPP)
                    MyPen2.Dispose()
                    ' At least three clipped vertices are needed for a fillable area, and an index
                    ' of -1 means the zone has no stage properties.
                    If Mx.Count > 2 And MySoilIndex >= 0 Then
                        Dim GPPL As New GraphicsPath
                        Dim MyPL(Mx.Count - 1) As PointF
                        ' Any exception while filling, such as MySoilIndex lying beyond MySoils,
                        ' skips the fill silently.
                        Try

                            For J = 0 To Mx.Count - 1
                                MyPL(J).X = CSng(Xo + (Mx(J).X - MyG.Xmin) * MyG.ScaleX)
                                MyPL(J).Y = CSng(Yo + (MyG.Ymax - Mx(J).Y) * MyG.ScaleY)

                            Next
                            Call GPPL.AddLines(MyPL)
                            Call GPPL.CloseFigure()
                            ' Painting white first makes a transparent soil color blend over white
                            ' instead of over whatever was drawn beneath.
                            Call g.FillPath(Brushes.White, GPPL)
                            Dim cc As Color = MySoils(MySoilIndex).Color
                            If ShowTransparentB = True Then
                                cc = GetTransparentColor(TRANLEVEL, cc)
                            End If
                            Dim MySB As New SolidBrush(cc)
                            Call g.FillPath(MySB, GPPL)
                            Call g.DrawPath(MyPen, GPPL)
                            MySB.Dispose()
                        Catch ex As Exception

                        End Try
                        GPPL.Dispose()
                    End If


                End If
                ' The hit-test outline is rebuilt from the full zone on every draw, active or not,
                ' so detection matches the last drawn position and scale.
                Call MyDetect.GRP.ClearMarkers()
                Call MyDetect.GRP.AddPath(GPP, False)
                MyPen.Dispose()
                GPP.Dispose()

            End If

        End Sub
        ''' <summary>
        ''' Clips the zone polygon against the ground polyline with cutBySurfaceLine and returns the
        ''' resulting vertices as points.
        ''' </summary>
        Function ReturnDrawingPath(ByRef xGround() As Double, ByRef yGround() As Double, ByRef crossPoly As List(Of Dpoint)) As List(Of Dpoint)
            Dim Surf As New sPolylineType

            For i = 0 To xGround.Length - 1
                Surf.addVertex(New sVertexType(xGround(i), yGround(i), 0))


            Next
            Dim Cross As New sPolylineType
            For Each p As Dpoint In crossPoly
                Cross.addVertex(New sVertexType(p.X, p.Y, 0))
            Next

            If crossPoly.Count > 1 Then
                Dim N As Integer = crossPoly.Count - 1
                ' Closes the polygon explicitly by repeating the first vertex when the last one
                ' differs.
                If crossPoly(0).X <> crossPoly(N).X Or crossPoly(0).Y <> crossPoly(N).Y Then Cross.addVertex(New sVertexType(crossPoly(0).X, crossPoly(0).Y, 0))

            End If

            ' Orientation is normalized before cutting, so cutBySurfaceLine always receives a
            ' clockwise closed polyline.
            If Not Cross.IsClockwise Then Cross.reverse()
            Cross.closed = True

            Dim Q As sPolylineType = Cross.cutBySurfaceLine(Surf)
            ReturnDrawingPath = New List(Of Dpoint)

            For Each v As sPolylineVertexType In Q.vertex
                ReturnDrawingPath.Add(New Dpoint With {.X = v.x, .Y = v.y})
            Next

        End Function

        ''' <summary>
        ''' Returns activity at stage MyN; stages beyond the list use the last entry, and an empty
        ''' list means inactive.
        ''' </summary>
        Function GetActiveState(ByRef MyN As Integer) As Boolean
            GetActiveState = False
            If IsActive.Count > 0 Then
                Dim N As Integer = IsActive.Count - 1
                N = Math.Min(N, MyN)
                GetActiveState = IsActive(N)
            End If

        End Function
        ''' <summary>
        ''' Returns the soil index of the property change with the greatest MyStage not exceeding
        ''' MyN, and passes its OCR back through MyOCR; on equal stages the later entry wins. The
        ''' first entry is the fallback even if it starts later, and with no entries the result is
        ''' -1 with OCR 1. Example: changes at stages 0 (soil 2), 3 (soil 5) and 6 (soil 1) give
        ''' soil 5 for MyN = 4, in any list order.
        ''' </summary>
        Public Function GetSoilIndexAtStage(ByRef MyN As Integer, ByRef MyOCR As Double) As Integer
            GetSoilIndexAtStage = -1

            Dim n As Integer = 0
            MyOCR = 1
            If StageProperties.Count > 0 Then
                GetSoilIndexAtStage = StageProperties(0).SoilIndex
                MyOCR = StageProperties(0).OCR

            End If

            For Each p As SoilZoneStageProperties In StageProperties
                If p.MyStage >= n And p.MyStage <= MyN Then
                    n = p.MyStage
                    GetSoilIndexAtStage = p.SoilIndex
                    MyOCR = (p.OCR)

                End If
            Next

        End Function
        ''' <summary>
        ''' Recomputes the bounding box from PT; an empty PT keeps the previous values.
        ''' </summary>
        Public Sub SetMinMaxXY()
            If PT.Count > 0 Then
                Xmax = PT(0).X
                yMax = PT(0).Y
                xMin = PT(0).X
                yMin = PT(0).Y
                If PT.Count > 1 Then

                    For i = 0 To PT.Count - 1
                        Xmax = Math.Max(Xmax, PT(i).X)
                        yMax = Math.Max(yMax, PT(i).Y)
                        xMin = Math.Min(xMin, PT(i).X)
                        yMin = Math.Min(yMin, PT(i).Y)
                    Next

                End If
            End If
        End Sub

        ''' <summary>
        ''' IsActive must hold at least nST+1 entries.
        ''' </summary>
        Public Sub SetSoilIndexesForAllStages(ByRef nST As Integer)
            SoilIndex.Clear()
            Dim MyOCR As Double
            For i = 0 To nST
                If IsActive(i) Then
                    SoilIndex.Add(GetSoilIndexAtStage(i, MyOCR))
                Else
                    SoilIndex.Add(-1)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes the zones inside one GENNAME element, passing each zone's list position as its
        ''' ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of SoilZone))
            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List")
            Dim j As Integer = -1
            For Each p As SoilZone In L
                j += 1
                p.WriteToXML(w, j)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Appends a new zone for every SoilZone child node, creating the list if it is Nothing;
        ''' existing entries are kept and other node names are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef w1 As Xml.XmlNodeList, ByRef L As List(Of SoilZone))
            If L Is Nothing Then
                L = New List(Of SoilZone)
            End If

            Dim nodeName As String
            Dim value As String
            For Each cn1 As Xml.XmlNode In w1
                nodeName = cn1.LocalName
                Select Case nodeName
                    Case "SoilZone"
                        Dim  MyS As SoilZone 
                        MyS = New SoilZone
                        MyS.ReadXML(cn1.ChildNodes )
                        L.Add(MyS)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' The element names here are the ones ReadXML matches. Numbers are converted to text
        ''' implicitly, so they must be read back under the same culture's number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SoilZone")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Name", Name)
            Call WriteDpointListToXML(w, PT, "PT", "List")
            Call WriteBooleanListToXML(w, "IsActive", IsActive, "List")
            w.WriteElementString("xMin", xMin)
            w.WriteElementString("xMax", Xmax)
            w.WriteElementString("yMin", yMin)
            w.WriteElementString("yMax", yMax)
            Call WriteIntegerListToXML(w, "SoilIndex", SoilIndex, "List")
            Call SoilZoneStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")
            w.WriteEndElement()

        End Sub


        ''' <summary>
        ''' Fills fields from matching child elements in any order and skips unknown ones. The
        ''' bounds read from xMin..yMax are then overwritten from PT when it has points.
        ''' </summary>
        Public Sub ReadXML(ByRef w1 As Xml.XmlNodeList)

            Dim nodeName As String
            For Each cn1 As Xml.XmlNode In w1
                nodeName = cn1.LocalName
                Select Case nodeName
                    Case "Name"
                        Name = cn1.InnerText
                    Case "PT"
                        Call ReadDpointListFromXML(cn1, PT)
                    Case "IsActive"
                        Call ReadBooleanListFromXML(cn1, IsActive)
                    Case "xMin"
                        xMin = cn1.InnerText
                    Case "xMax"
                        Xmax = cn1.InnerText
                    Case "yMin"
                        yMin = cn1.InnerText
                    Case "yMax"
                        yMax = cn1.InnerText
                    Case "StageProperties"
                        SoilZoneStageProperties.ReadList(cn1.ChildNodes, StageProperties)
                    Case "SoilIndex"
                        ReadIntegerListFromXML(cn1, SoilIndex)

                End Select
            Next

            Call SetMinMaxXY()


        End Sub
        ''' <summary>
        ''' Returns the indexes of zones whose last drawn outline contains screen point (x1, y1), or
        ''' Nothing when there are no zones or no hits. Zones must have been drawn for MyDetect to
        ''' hold an outline.
        ''' </summary>
        Public Shared Function ReturnDetectedList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of SoilZone)) As List(Of Integer)
            If T.Count = 0 Then Return Nothing

            ReturnDetectedList = New List(Of Integer)
            Dim n As Integer = -1
            For Each p As SoilZone In T
                n += 1
                If p.MyDetect.IsDetected(x1, y1) Then
                    ReturnDetectedList.Add(n)
                End If
            Next
            If ReturnDetectedList.Count > 0 Then
                Return ReturnDetectedList
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Zones are applied in list order, so where zones overlap at x, the later zone's layers
        ''' are spliced in last.
        ''' </summary>
        Public Shared Sub AdjustBoringForZones(ByRef MyB As Boring, ByRef MyN As Integer, ByRef x As Double, ByRef SLS() As Soil, ByRef MyZones As List(Of SoilZone))
            For Each Z As SoilZone In MyZones
                Call Z.ModifyBoring(MyB, MyN, x, SLS)
            Next

        End Sub
        ''' <summary>
        ''' Splices this zone into boring MyB's layer list along the vertical line x at stage MyN.
        ''' Each pair of crossing elevations, y(I) above and y(I+1) below, becomes one new layer
        ''' with the zone's soil and OCR, and the host layer at the lower crossing continues below
        ''' it. Layers whose tops fall strictly between the crossings are removed, and index 0 is
        ''' never replaced.
        ''' </summary>
        Public Sub ModifyBoring(ByRef MyB As Boring, ByRef MyN As Integer, ByRef x As Double, ByRef SLS() As Soil)
            Dim y() As Double
            Try
                If Not GetActiveState(MyN) Then Exit Sub
                If PT.Count <= 2 Then Exit Sub
                ' Outside the bounding box, the vertical line cannot cross the outline.
                If x < xMin Or x > Xmax Then Exit Sub
                If Inter_ClosedPath_MultiYatX(PT, y, x) Then
                    Dim OCR As Double
                    Dim MyIndx As Integer = GetSoilIndexAtStage(MyN, OCR)
                    ' After sorting and removing duplicates, crossings are read in pairs. A single
                    ' distinct crossing adds nothing, and an odd leftover crossing is ignored.
                    Array_Sort(y, True)
                    Array_removeDuplicate(y)
                    If y.GetUpperBound(0) = 0 Then Exit Sub
                    Dim j1 As Integer
                    Dim E1 As Double = MyB.MyLayers(0).EL
                    Dim j2, j As Integer
                    For I = 0 To y.GetUpperBound(0) - 1 Step 2
                        ' A result below 1 is treated as the crossing lying above layer 1, so the
                        ' zone layer goes in at index 1.
                        j1 = LayerIndexAtEL(MyB, y(I))
                        j2 = LayerIndexAtEL(MyB, y(I + 1))
                        If j1 < 1 Then
                            Dim MyL As New SoilLayer
                            MyL.EL = y(I)
                            ' The layer's OCR is floored at 1 (so 0.8 is stored as 1), while
                            ' Ko_nOCR receives the stage OCR as stored.
                            MyL.OCR = Math.Max(OCR, 1)
                            MyL.LayerIndx = MyIndx
                            MyL.Ko = Ko_nOCR(SLS(MyIndx), OCR)
                            ' The insertion shifts the old layers down one, so the old layer 1 is
                            ' now at index 2 and j2 must be read one higher.
                            MyB.MyLayers.Insert(1, MyL)
                            If j2 < 1 Then
                                MyB.MyLayers(2).EL = y(I + 1)
                            ElseIf j2 = MyB.MyLayers.Count - 1 Then
                                For k = MyB.MyLayers.Count - 2 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)

                                Next
                                j = MyB.MyLayers.Count - 1
                                MyB.MyLayers(j).EL = y(I + 1)

                            Else
                                j2 += 1
                                MyB.MyLayers(j2).EL = y(I + 1)
                                For k = j2 - 1 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)

                                Next
                            End If

                        ElseIf j1 = j2 Then
                            Dim MyL As New SoilLayer
                            MyL.EL = y(I)
                            MyL.OCR = Math.Max(OCR, 1)
                            MyL.LayerIndx = MyIndx
                            MyL.Ko = Ko_nOCR(SLS(MyIndx), OCR)
                            Dim MyL2 As New SoilLayer
                            MyB.MyLayers(j1).Copy(MyL2)
                            MyL2.EL = y(I + 1)
                            ' The zone layer is inserted below the host when its top lies under
                            ' the host's top; otherwise it replaces the host at j1.
                            If y(I) < MyB.MyLayers(j1).EL Then
                                MyB.MyLayers.Insert(j1 + 1, MyL)
                                j = j1 + 2
                            Else
                                MyB.MyLayers(j1) = MyL
                                j = j1 + 1
                            End If
                            MyB.MyLayers.Insert(j, MyL2)

                        Else
                            Dim MyL As New SoilLayer
                            MyL.EL = y(I)
                            MyL.OCR = Math.Max(OCR, 1)
                            MyL.LayerIndx = MyIndx
                            MyL.Ko = Ko_nOCR(SLS(MyIndx), OCR)
                            Dim MyL2 As New SoilLayer
                            MyB.MyLayers(j2).Copy(MyL2)
                            MyL2.EL = y(I + 1)


                            If y(I) < MyB.MyLayers(j1).EL Then
                                MyB.MyLayers.Insert(j1 + 1, MyL)
                                j = j2 + 1
                            Else
                                MyB.MyLayers(j1) = MyL
                                j = j2
                            End If
                            If y(I) < MyB.MyLayers(j).EL Then
                                MyB.MyLayers.Insert(j, MyL2)
                            Else
                                MyB.MyLayers(j) = MyL2
                            End If

                            ' Walking upward from j-1 keeps removals from shifting indexes that
                            ' are still to be visited.
                            For K = j - 1 To j1 Step -1
                                If MyB.MyLayers(K).EL > y(I + 1) And MyB.MyLayers(K).EL < y(I) Then MyB.MyLayers.RemoveAt(K)

                            Next

                        End If

                    Next

                End If
            Catch ex As Exception
                ' Any failure is shown in a message box, and the boring keeps whatever changes
                ' were made before it.
                MsgBox(ex.ToString)
            End Try


        End Sub


    End Class

    ''' <summary>
    ''' One property change for a zone: from stage MyStage on, the zone uses SoilIndex and OCR until
    ''' a later change; the defaults are soil 1 and OCR 1.
    ''' </summary>
    Public Class SoilZoneStageProperties
        Public MyStage As Integer
        Public SoilIndex As Integer = 1
        Public OCR As Double = 1
        Public Function Clone() As SoilZoneStageProperties
            Clone = New SoilZoneStageProperties
            Clone.MyStage = MyStage
            Clone.SoilIndex = SoilIndex
            Clone.OCR = OCR

        End Function
        ''' <summary>
        ''' Uses the same layout as the zone list: one GENNAME element, with each entry's position
        ''' passed as its ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SoilZoneStageProperties), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List")
            Dim j As Integer = -1
            For Each p As SoilZoneStageProperties In L
                j += 1
                p.WriteToXML(w, j)
            Next
            w.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SoilZoneStageProperties")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("MyStage", MyStage)
            w.WriteElementString("SoilIndex", SoilIndex)
            w.WriteElementString("OCR", OCR)
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Unlike SoilZone.ReadXMLlist, this clears L first, so loading replaces the stage
        ''' properties.
        ''' </summary>
        Public Shared Sub ReadList(ByRef w1 As Xml.XmlNodeList, ByRef L As List(Of SoilZoneStageProperties))

            Dim name As String
            L.Clear()
            For Each cn1 As Xml.XmlNode In w1
                name = cn1.LocalName
                Select Case name
                    Case "SoilZoneStageProperties"
                        Dim MyS As SoilZoneStageProperties = New SoilZoneStageProperties

                        MyS.ReadXML(cn1.ChildNodes)
                        L.Add(MyS)
                End Select
            Next


        End Sub

        ''' <summary>
        ''' Values are converted implicitly from element text; missing elements keep the defaults.
        ''' </summary>
        Public Sub ReadXML(ByRef x As Xml.XmlNodeList)


            Dim name As String
            For Each cn1 As Xml.XmlNode In x
                name = cn1.LocalName
                Select Case name
                    Case "MyStage"
                        MyStage = cn1.InnerText
                    Case "SoilIndex"
                        SoilIndex = cn1.InnerText
                    Case "OCR"
                        OCR = cn1.InnerText
                End Select
            Next

        End Sub


    End Class

End Module
