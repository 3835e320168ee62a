' Stores utility lines as networks of polyline segments built from points, where each point
' carries a positioned cross-section, and reads and writes these networks as XML. Saving writes
' the shared tag counters first and then every network. Loading restores those counters before
' rebuilding the list, so tags made afterwards continue numbering after the loaded ones. A segment
' gets its cross-sections from a tunnel section or an embankment template found by SECTION_TAG:
' each point receives a direction and a width scale, then outlines placed at its position. Stage
' activity and stage properties are looked up in ItemStageProperties lists, checking a point's own
' list before its segment's.
Imports Networker.CoreNetworker
Imports Networker.Exporter
Imports DevExpress.XtraReports.UI
Imports DeepEx
Imports DeepExCloud.MSgraphNodeNode
Imports DeepExCloud.MSgraphNodeCloud
Imports DeepExCloud

Module MOD_UtilityLines

    Public Class UtilityNetworkReadSaveUtil
        ''' <summary>
        ''' Serializes the whole list into an indented XML string under a root element named
        ''' UtilityFullData with ID "ALL". Any exception during writing yields an empty string
        ''' rather than partial XML, so callers can test for "" to detect failure.
        ''' </summary>
        Public Shared Function writeSectionsToXMLString(ByRef UL As List(Of UtilityNetwork)) As String
            Dim sb As New System.Text.StringBuilder
            Try
                Dim settings As New System.Xml.XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = vbTab
                settings.Encoding = New System.Text.UTF8Encoding
                Dim w As System.Xml.XmlWriter
                w = System.Xml.XmlWriter.Create(sb, settings)

                ' The root element name passed here must match the "/UtilityFullData" path that
                ' readXMLString selects, or saved data will not load back.
                Call WriteToXML(w, "ALL", UL, "UtilityFullData")

                w.Flush()
                w.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return sb.ToString
        End Function
        ''' <summary>
        ''' Parses a string produced by writeSectionsToXMLString and refills UL through ReadXML. It
        ''' returns False on any parse or conversion error. Because ReadXML clears UL before adding,
        ''' a failure partway through can leave UL holding only the networks read before the error.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef UL As List(Of UtilityNetwork)) As Boolean
            Try
                Dim r As System.Xml.XmlReader
                r = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim X As New System.Xml.XmlDocument
                Dim wn As Xml.XmlNodeList
                X.Load(r)
                ' Only a root element named UtilityFullData is selected; a document with any other
                ' root leaves UL untouched and still returns True.
                wn = X.SelectNodes("/UtilityFullData")

                For Each c As Xml.XmlNode In wn
                    Dim s As String = c.LocalName
                    If s = "UtilityFullData" Then
                        Dim xC As Xml.XmlNodeList = c.ChildNodes
                        Call ReadXML(xC, UL)

                    End If
                Next
                r.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes one container element holding the tag counters followed by each network. Each
        ''' network's ID attribute is its zero-based position in UL.
        ''' </summary>
        Public Shared Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, ByRef UL As List(Of UtilityNetwork),
                            Optional ByVal GENNAME As String = "UtilityFullData")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            ' Counters are written before the networks so that a reader restores them before any
            ' network is built.
            Call UtilityNetworkTagManager.WriteToXML(w)

            Dim i As Integer = -1
            For Each v In UL
                i = i + 1
                v.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds UL from the child nodes of the container. Tag-manager nodes overwrite the
        ''' shared counters, and each UtilityNetwork node becomes a new network appended in document
        ''' order. Nodes with other names are skipped.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wl As Xml.XmlNodeList, ByRef UL As List(Of UtilityNetwork))
            Call UL.Clear()

            For Each c As Xml.XmlNode In wl
                Dim s As String = c.LocalName
                Debug.Print(s)
                Dim cx As Xml.XmlNodeList = c.ChildNodes

                If s = "UtilityNetworkTagManager" Then
                    Call UtilityNetworkTagManager.ReadXML(cx)
                ElseIf s = "UtilityNetwork" Then

                    ' The argument 0 converts to False, so no new tag is drawn from the counter;
                    ' the stored TAG is read back from XML instead.
                    Dim P As New UtilityNetwork(0)
                    Call P.ReadXML(cx)
                    UL.Add(P)
                End If

            Next
        End Sub
    End Class

    ''' <summary>
    ''' Holds three process-wide counters that hand out unique, increasing tags for networks,
    ''' segments and points. Any constructor called with SetTag True advances one of them. The
    ''' counters are shared by every network in memory, so loading a file overwrites them with the
    ''' saved values.
    ''' </summary>
    Public Class UtilityNetworkTagManager
        Public Shared UtilityNetworkCounter As Integer = 0
        Public Shared LineSegmentCounter As Integer = 0
        Public Shared LinePointCounter As Integer = 0

        ''' <summary>
        ''' Sets all three counters back to zero, after which the next tags issued are "_1" of each
        ''' kind again. Tags already assigned to existing objects are not changed.
        ''' </summary>
        Public Shared Sub Reset()
            UtilityNetworkCounter = 0
            LineSegmentCounter = 0
            LinePointCounter = 0
        End Sub

        ' UTILNET_
        Public Shared Function GetNextUtilityNetworkTag() As String
            ' Increment-then-format: with the counter at 3 the next tag is "UTILNET_4", so the
            ' first tag after a reset ends in 1.
            UtilityNetworkCounter = UtilityNetworkCounter + 1
            Return "UTILNET_" & UtilityNetworkCounter
        End Function

        ' ULINESEG_
        Public Shared Function GetNextItemLineSegmentTag() As String
            ' Same scheme as the network tags, using its own independent counter.
            LineSegmentCounter = LineSegmentCounter + 1
            Return "ULINESEG_" & LineSegmentCounter
        End Function

        ' ULINEPT_
        Public Shared Function GetNextItemLinePointTag() As String
            ' Same scheme for points. Every point created with SetTag True uses one number,
            ' including points made while building segments from surface lines.
            LinePointCounter = LinePointCounter + 1
            Return "ULINEPT_" & LinePointCounter
        End Function

        ''' <summary>
        ''' Writes the three counter values as child elements under one element with ID "TAGS".
        ''' ReadXML matches these element names exactly.
        ''' </summary>
        Public Shared Sub WriteToXML(ByRef w As System.Xml.XmlWriter)
            w.WriteStartElement("UtilityNetworkTagManager")
            w.WriteAttributeString("ID", "TAGS")

            w.WriteElementString("UtilityNetworkCounter", UtilityNetworkCounter)
            w.WriteElementString("LineSegmentCounter", LineSegmentCounter)
            w.WriteElementString("LinePointCounter", LinePointCounter)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns each known counter from its element text through implicit Integer conversion. A
        ''' counter whose element is absent keeps its current value, and non-numeric text throws.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wl As Xml.XmlNodeList)

            For Each c As Xml.XmlNode In wl
                Dim s As String = c.LocalName
                Debug.Print(s)

                If s = "UtilityNetworkCounter" Then
                    UtilityNetworkCounter = c.InnerText
                ElseIf s = "LineSegmentCounter" Then
                    LineSegmentCounter = c.InnerText
                ElseIf s = "LinePointCounter" Then
                    LinePointCounter = c.InnerText
                End If

            Next
        End Sub
    End Class


    ''' <summary>
    ''' One named utility network: a list of polyline segments plus category labels, purpose and
    ''' construction codes, and a cost-estimation flag. It forwards stage activation, hit testing,
    ''' intersection queries and section regeneration to its segments.
    ''' </summary>
    Public Class UtilityNetwork
        Public NAME As String
        Public CATEGORY As New List(Of String)
        Public Items As New List(Of ItemLineSegment)
        Public TAG As String
        ' typical "Oil", "GAS", "CommCable", "Water", "Sewer", "Electric"
        Public PurposeType As Integer = -1
        ''' <summary>
        ''' Like PurposeType, this is stored only as an integer code here; no text mapping is
        ''' applied in this class.
        ''' </summary>
        Public ConstructionType As Integer = 0
        ' Typical "Conduit", "PIT", "Pipe", "Box",

        Public IncludeInCostEstimation As Boolean

        ''' <summary>
        ''' Passing True draws a new network tag from the shared counter. Copies and XML loading
        ''' pass False so they do not use up tag numbers.
        ''' </summary>
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag = True Then Me.TAG = UtilityNetworkTagManager.GetNextUtilityNetworkTag()
        End Sub
        ''' <summary>
        ''' Deep-copies this network into v. CATEGORY entries are appended to whatever v already
        ''' holds, while v.Items is cleared and refilled with per-segment copies. When copyTag is
        ''' False, v keeps its own TAG, and each copied segment and point keeps the tag of the fresh
        ''' object.
        ''' </summary>
        Public Sub Copy(ByRef copyTag As Boolean, ByRef v As UtilityNetwork)
            v.NAME = Me.NAME
            v.CATEGORY.AddRange(Me.CATEGORY)

            If copyTag = True Then v.TAG = Me.TAG
            v.PurposeType = Me.PurposeType
            v.ConstructionType = Me.ConstructionType
            v.IncludeInCostEstimation = Me.IncludeInCostEstimation
            v.Items.Clear()
            For Each v1 In Me.Items
                ' Built with False so copying never advances the segment counter; CopyTo then
                ' decides whether the tag is carried over.
                Dim v2 As New ItemLineSegment(False)
                v1.CopyTo(copyTag, v2)
                v.Items.Add(v2)
            Next

        End Sub

        ''' <summary>
        ''' Returns a new network carrying the same data and cloned segments. The clone's TAG is set
        ''' only when CopyTag is True; otherwise it stays Nothing, because the constructor is called
        ''' with False.
        ''' </summary>
        Public Function Clone(ByVal CopyTag As Boolean) As UtilityNetwork
            Dim MyClone As UtilityNetwork = New UtilityNetwork(False)
            MyClone.NAME = Me.NAME
            If Me.CATEGORY Is Nothing = False Then MyClone.CATEGORY.AddRange(Me.CATEGORY)
            If CopyTag = True Then MyClone.TAG = Me.TAG
            MyClone.PurposeType = Me.PurposeType
            MyClone.ConstructionType = Me.ConstructionType
            MyClone.IncludeInCostEstimation = Me.IncludeInCostEstimation

            For Each MyItem In Items
                MyClone.Items.Add(MyItem.Clone(CopyTag))
            Next
            Return MyClone
        End Function

        ''' <summary>
        ''' Writes the network's fields, then one ItemLineSegment element per segment, each with ID
        ''' "ALL". ReadXML identifies segments by element name, not by that ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("UtilityNetwork")
            w.WriteAttributeString("ID", ID)
            Call MOD_XML.WriteStringListToXML(w, "CATEGORY", Me.CATEGORY, "ALL")
            w.WriteElementString("NAME", Me.NAME)
            w.WriteElementString("TAG", Me.TAG)
            w.WriteElementString("PurposeType", Me.PurposeType)
            w.WriteElementString("ConstructionType", Me.ConstructionType)
            w.WriteElementString("IncludeInCostEstimation", Me.IncludeInCostEstimation)

            For Each v In Me.Items
                v.WriteToXML(w, "ALL")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears categories and segments, then fills fields from the child elements in any order.
        ''' Missing elements leave the current values, including the defaults of -1 for PurposeType
        ''' and 0 for ConstructionType. Bad numeric or Boolean text throws to the caller.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            Call Me.CATEGORY.Clear()
            Call Me.Items.Clear()

            For Each c As Xml.XmlNode In wl
                Dim s As String = c.LocalName
                Debug.Print(s)

                Select Case s
                    Case "NAME"
                        Me.NAME = CStr(c.InnerText)
                    Case "TAG"
                        Me.TAG = CStr(c.InnerText)
                    Case "CATEGORY"
                        Call MOD_XML.ReadStringListFromXML(c, Me.CATEGORY)
                    Case "ItemLineSegment"

                        Dim P As New ItemLineSegment(0)
                        Dim xC As Xml.XmlNodeList = c.ChildNodes
                        Call P.ReadXML(xC)
                        Me.Items.Add(P)

                    Case "PurposeType"
                        Me.PurposeType = CInt(c.InnerText)
                    Case "ConstructionType"
                        Me.ConstructionType = CInt(c.InnerText)
                    Case "IncludeInCostEstimation"
                        Me.IncludeInCostEstimation = CBool(c.InnerText)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Turns a surface polyline into a new segment at constant elevation ELEV, tags each point
        ''' with the tunnel section, and builds the cross-sections through SetFromTunnelSection.
        ''' Nothing is added when the polyline has no point array or only one point.
        ''' </summary>
        Public Sub AddFromSurfaceLine(ByRef s As SurfaceLine, ByRef ELEV As Double, ByRef T As TunnelSection,
                                      ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection))
            If s.PT Is Nothing = True Then Exit Sub
            If s.PT.GetUpperBound(0) = 0 Then Exit Sub
            Dim MyNet As New ItemLineSegment(True)
            Dim ii As Integer = Me.Items.Count + 1
            Dim jmax As Integer = s.PT.GetUpperBound(0)
            ' GetUpperBound gives the last index, so jmax + 1 points are copied, named P0, P1 and
            ' so on in source order.
            For j = 0 To jmax
                Dim MyPT As New ItemLinePoint(True)
                MyPT.Name = "P" & j
                MyPT.SECTION_TAG = T.Tag
                MyPT.N1.x = s.PT(j).X
                MyPT.N1.y = s.PT(j).Y
                MyPT.N1.z = ELEV
                MyNet.Items.Add(MyPT)
            Next
            MyNet.NAME = "Line " & ii
            ' The points must already be added here, because the direction and scale calculation
            ' needs at least two of them.
            Call MyNet.SetFromTunnelSection(T, MyI, Linings)
            Me.Items.Add(MyNet)

        End Sub
        ''' <summary>
        ''' Rebuilds the sections of every segment from the current tunnel sections, found by each
        ''' segment's SECTION_TAG. A segment whose tag matches no section keeps its existing
        ''' geometry.
        ''' </summary>
        Public Sub Regenerate(ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection), ByRef TunnelSections As List(Of TunnelSection))

            '29-03-2021
            For Each pv As ItemLineSegment In Me.Items
                Dim MyT As TunnelSection = TunnelSection.ReturnBasedOnTag(pv.SECTION_TAG, TunnelSections)
                If MyT Is Nothing = False Then Call pv.SetFromTunnelSection(MyT, MyI, Linings)
            Next
        End Sub
        ''' <summary>
        ''' Shared form of the instance method above that works on the given network o. The lookup
        ''' and the skip rule are the same.
        ''' </summary>
        Public Shared Sub Regenerate(ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection), ByRef TunnelSections As List(Of TunnelSection), ByRef o As UtilityNetwork)

            '29-03-2021
            For Each pv As ItemLineSegment In o.Items

                Dim MyT As TunnelSection = TunnelSection.ReturnBasedOnTag(pv.SECTION_TAG, TunnelSections)
                If MyT Is Nothing = False Then Call pv.SetFromTunnelSection(MyT, MyI, Linings)
            Next
        End Sub
        ''' <summary>
        ''' Embankment counterpart: each segment's SECTION_TAG is looked up among the templates, and
        ''' matching segments are rebuilt through SetFromEmbankmentSection. Unmatched segments are
        ''' left unchanged.
        ''' </summary>
        Public Shared Sub Regenerate(ByRef MyI As ProjectInformation, ByRef EMB As List(Of EmbankmentTemplate), ByRef o As UtilityNetwork)
            For Each pv As ItemLineSegment In o.Items

                Dim MyT As EmbankmentTemplate = EmbankmentTemplate.ReturnBasedOnTag(pv.SECTION_TAG, EMB)
                If MyT Is Nothing = False Then Call pv.SetFromEmbankmentSection(MyT, MyI)
            Next

        End Sub

        ''' <summary>
        ''' Hit-tests the segments in order and updates their selection flags. Segments before the
        ''' first hit are deselected. The first hit is selected and the loop stops there, so
        ''' segments after it keep their previous state. ChangeHasOccured is only ever set to True,
        ''' so the caller must reset it.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            ' note the same function as the function below but returns boolean instead of an ItemLineSegment
            For Each MyItemLine In Me.Items
                Dim PrevState As Boolean = MyItemLine.MyDP.IsSelected

                If MyItemLine.MyDP.IsDetected(MyX, MyY) = True Then
                    If PrevState = False Then
                        ChangeHasOccured = True
                        MyItemLine.MyDP.IsSelected = True
                    End If
                    Return True
                Else
                    If PrevState = True Then
                        MyItemLine.MyDP.IsSelected = False
                        ChangeHasOccured = True
                    End If
                End If

            Next
            Return False
        End Function
        ''' <summary>
        ''' Returns the indices of networks with at least one hit segment, and updates selection in
        ''' each one as a side effect. An empty input list returns Nothing rather than an empty
        ''' list, so callers must check for both.
        ''' </summary>
        Public Shared Function DetectedListAtPoint(ByRef U As List(Of UtilityNetwork), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            If U.Count = 0 Then Return Nothing

            Dim DL As New List(Of Integer)


            For i = 0 To U.Count - 1
                If U(i).IsDetected(MyX, MyY, ChangeHasOccured) = True Then DL.Add(i)
            Next
            Return DL
        End Function

        ''' <summary>
        ''' Unlike IsDetected, this collects the index of every hit segment and leaves all selection
        ''' flags unchanged.
        ''' </summary>
        Public Function DetectedItemLineList(ByRef MyX As Integer, ByRef MyY As Integer) As List(Of Integer)
            Dim CLASSIFIED As New List(Of Integer)
            Dim i As Integer = -1

            For Each MyItemLine In Me.Items
                i = i + 1
                Dim PrevState As Boolean = MyItemLine.MyDP.IsSelected

                If MyItemLine.MyDP.IsDetected(MyX, MyY) = True Then
                    CLASSIFIED.Add(i)
                End If
            Next
            Return CLASSIFIED
        End Function

        Public Sub ActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For Each Itm In Items
                Itm.ActivateFromStage(MyN1, MyN2)
            Next
        End Sub
        Public Sub DeactivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For Each Itm In Items
                Itm.DeactivateFromStage(MyN1, MyN2)
            Next
        End Sub
        ''' <summary>
        ''' Collects the plan crossings of the line N1–N2 with every segment of this network into
        ''' one flat list. The list does not record which segment each point came from.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLine(ByRef N1 As NODE, ByRef N2 As NODE) As List(Of NODE)
            Dim LP As New List(Of NODE)
            For Each v In Me.Items
                Dim LP1 As New List(Of NODE)
                LP1 = v.ListOfIntersectionPointsWithLine(N1, N2)
                If LP1.Count > 0 Then
                    LP.AddRange(LP1)
                End If
            Next
            Return LP
        End Function
        ''' <summary>
        ''' Node3D overload that converts both ends and forwards to the NODE version.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLineWithItmlList(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef MyIndx As Integer) As List(Of UtilityIntersectionTemp)
            Return ListOfIntersectionPointsWithLineWithItmlList(N1.ToSimpleNode, N2.ToSimpleNode, MyIndx)
        End Function

        ''' <summary>
        ''' For each segment crossed by N1–N2, builds one UtilityIntersectionTemp whose ItemIndex is
        ''' the caller's MyIndx. Inside it, each UtilityItemSegInter has ItemIndex set to the
        ''' segment's position in this network. The loop adds one such entry per crossing point, and
        ''' each entry carries the segment's full point list and full list of crossed sub-segment
        ''' indices. Segments with no crossing add nothing.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLineWithItmlList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef MyIndx As Integer) As List(Of UtilityIntersectionTemp)
            Dim LP As New List(Of UtilityIntersectionTemp)
            Dim MyNet As Integer = -1

            For Each v In Me.Items
                MyNet = MyNet + 1
                Dim LP1 As New List(Of NODE)
                Dim IPITM As New List(Of Integer)
                ' IPITM receives, for each crossing point in LP1, the index of the sub-segment
                ' start point, so the two lists run in parallel.
                LP1 = v.ListOfIntersectionPointsWithLineWithItemList(N1, N2, IPITM)
                If LP1.Count > 0 Then
                    Dim T As New UtilityIntersectionTemp
                    T.ItemIndex = MyIndx
                    If v.GeoSectionTag <> "" Then T.GeoSectionTag = v.GeoSectionTag

                    For i = 0 To LP1.Count - 1
                        Dim iSEG As New UtilityItemSegInter

                        iSEG.ItemIndex = MyNet
                        iSEG.N.AddRange(LP1)
                        iSEG.Itms.AddRange(IPITM)
                        T.Itms.Add(iSEG)

                    Next
                    LP.Add(T)

                End If
            Next
            Return LP
        End Function

        ''' <summary>
        ''' Returns True as soon as any segment of any network crosses N1–N2, and False for an empty
        ''' list.
        ''' </summary>
        Public Shared Function LineIntersectsItems(ByRef L As List(Of UtilityNetwork), ByRef N1 As NODE, ByRef N2 As NODE) As Boolean
            For Each U In L
                Dim LP1 As New List(Of NODE) 'ItemLineSegment
                LP1 = U.ListOfIntersectionPointsWithLine(N1, N2)
                If LP1.Count > 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Node3D overload of the angle-limited search below.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef MyIndx As Integer, ByRef THETAradLimit As Double) As List(Of UtilityIntersectionTemp)
            Return ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(N1.ToSimpleNode, N2.ToSimpleNode, MyIndx, THETAradLimit)
        End Function
        ''' <summary>
        ''' Same result layout as ListOfIntersectionPointsWithLineWithItmlList, but each segment
        ''' drops crossings whose angle is shallower than THETAradLimit, as decided in
        ''' ListOfIntersectionPointsWithLineWithItemListWithThetaLimit.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(ByRef N1 As NODE, ByRef N2 As NODE, ByRef MyIndx As Integer, ByRef THETAradLimit As Double) As List(Of UtilityIntersectionTemp)
            Dim LP As New List(Of UtilityIntersectionTemp)
            Dim MyNet As Integer = -1

            For Each v In Me.Items
                MyNet = MyNet + 1
                Dim LP1 As New List(Of NODE)
                Dim IPITM As New List(Of Integer)
                LP1 = v.ListOfIntersectionPointsWithLineWithItemListWithThetaLimit(N1, N2, IPITM, THETAradLimit)
                If LP1.Count > 0 Then
                    Dim T As New UtilityIntersectionTemp
                    T.ItemIndex = MyIndx
                    If v.GeoSectionTag <> "" Then T.GeoSectionTag = v.GeoSectionTag

                    For i = 0 To LP1.Count - 1
                        Dim iSEG As New UtilityItemSegInter

                        iSEG.ItemIndex = MyNet
                        iSEG.N.AddRange(LP1)
                        iSEG.Itms.AddRange(IPITM)
                        T.Itms.Add(iSEG)

                    Next
                    LP.Add(T)
                End If
            Next
            Return LP
        End Function


        ''' <summary>
        ''' Embankment version of AddFromSurfaceLine. It sets the segment's SECTION_TAG and a sandy
        ''' display colour, but does not build sections. Regenerate with the embankment list does
        ''' that later. Surface lines with fewer than two points are ignored.
        ''' </summary>
        Public Sub AddFromSurfaceLineForEmbankment(ByRef s As SurfaceLine, ByRef ELEV As Double, ByRef T As EmbankmentTemplate,
                                      ByRef MyI As ProjectInformation)
            If s.PT Is Nothing = True Then Exit Sub
            If s.PT.GetUpperBound(0) = 0 Then Exit Sub
            Dim MyNet As New ItemLineSegment(True)
            MyNet.SECTION_TAG = T.TAG
            Dim ii As Integer = Me.Items.Count + 1
            Dim jmax As Integer = s.PT.GetUpperBound(0)
            For j = 0 To jmax
                Dim MyPT As New ItemLinePoint(True)
                MyPT.Name = "P" & j
                MyPT.SECTION_TAG = T.TAG
                MyPT.N1.x = s.PT(j).X
                MyPT.N1.y = s.PT(j).Y
                MyPT.N1.z = ELEV
                MyNet.Items.Add(MyPT)
            Next
            MyNet.MyColor = Color.SandyBrown
            MyNet.NAME = "Line " & ii
            Me.Items.Add(MyNet)
        End Sub

        ''' <summary>
        ''' Starting from segment iP1, chains other segments whose start continues the current end
        ''' direction. Directions come from the last two points of the current tail and from the
        ''' tail's end point to each candidate's first point. A candidate within TOL of that
        ''' direction is appended and becomes the new tail. Candidates are tried once each, in index
        ''' order, so a continuation with a lower index than its predecessor can be missed. Each
        ''' candidate needs at least one point, and the start segment needs at least two.
        ''' </summary>
        Public Function GetListOfSegmentsAlongItemLine(ByRef iP1 As Integer, ByRef TOL As Double) As List(Of ItemLineSegment)

            Dim MySegs As New List(Of ItemLineSegment)
            MySegs.Add(Me.Items(iP1))
            If Me.Items.Count = 1 Then Return MySegs

            Dim LastIP = 0, EndIP As Integer, NextIP As Integer
            ' Count - 2 and Count - 1 index the last two points; their direction is the heading
            ' that following segments must match.
            EndIP = MySegs(0).Items.Count - 2
            NextIP = EndIP + 1
            Dim DIR0 As Double, DIRn As Double
            DIR0 = FindAnglefromX(MySegs(0).Items(EndIP).N1, MySegs(0).Items(NextIP).N1)


            ' The single-segment case returned earlier, so the loop only runs when there are other
            ' segments to test.
            For ix = 0 To Me.Items.Count - 1
                If ix <> iP1 Then
                    DIRn = FindAnglefromX(MySegs(LastIP).Items(NextIP).N1, Me.Items(ix).Items(0).N1)
                    If VAL_IsWithinTolerance(DIRn, DIR0, TOL) = True Then
                        MySegs.Add(Me.Items(ix))
                        LastIP = MySegs.Count - 1

                        EndIP = MySegs(LastIP).Items.Count - 2
                        NextIP = EndIP + 1
                        DIR0 = FindAnglefromX(MySegs(LastIP).Items(EndIP).N1, MySegs(LastIP).Items(NextIP).N1)

                    End If
                End If
            Next
            Return MySegs
        End Function
        ''' <summary>
        ''' Gathers, across all networks, the segments whose GeoSectionTag equals the given text.
        ''' iNET receives each network index once per network that has a match, not once per
        ''' segment, so it can be shorter than the returned list. iNET must already exist.
        ''' </summary>
        Public Shared Function GetListOfSegmentsWithMatchingGeoSectionTag(ByRef L As List(Of UtilityNetwork), ByRef GeoSectionTagToMatch As String, ByRef iNET As List(Of Integer)) As List(Of ItemLineSegment)
            Dim myINET As Integer = -1
            Dim LP As New List(Of ItemLineSegment)
            For Each U In L
                myINET = myINET + 1
                Dim LP1 As New List(Of ItemLineSegment)
                LP1 = U.GetListOfSegmentsWithMatchingGeoSectionTagBase(GeoSectionTagToMatch)
                If LP1.Count > 0 Then
                    iNET.Add(myINET)
                    LP.AddRange(LP1)
                End If
            Next
            Return LP
        End Function
        ''' <summary>
        ''' Exact, case-sensitive comparison; segments whose GeoSectionTag is Nothing match only a
        ''' tag that compares equal to Nothing under VB string rules.
        ''' </summary>
        Public Function GetListOfSegmentsWithMatchingGeoSectionTagBase(ByRef GeoSectionTagToMatch As String) As List(Of ItemLineSegment)
            Dim LP As New List(Of ItemLineSegment)

            For Each v In Me.Items
                If v.GeoSectionTag = GeoSectionTagToMatch Then LP.Add(v)
            Next
            Return LP
        End Function

    End Class
    ''' <summary>
    ''' A polyline of ItemLinePoints with display, staging and hit-test state. The segment decides
    ''' per-point section tags, activity by stage, and stage-property fallback for its points. It
    ''' also answers plan-length, station and crossing queries using the N1 coordinates of its
    ''' points.
    ''' </summary>
    Public Class ItemLineSegment
        Public NAME As String
        Public Items As New List(Of ItemLinePoint)
        ''' <summary>
        ''' Unique segment tag drawn from the shared counter when constructed with True.
        ''' </summary>
        Public TAG As String
        ' the tag of the Section that would be usually applied
        Public SECTION_TAG As String
        ' If TRUE the section might not be checked
        Public UseSameSection As Boolean = True
        ''' <summary>
        ''' Serialized flag; no code here switches geometry between N1 and GLOB based on it.
        ''' </summary>
        Public UseLongitudeLatitude As Boolean
        ''' <summary>
        ''' Hit-test path used by IsDetected and DetectedItemLineList; its IsSelected flag holds the
        ''' selection state.
        ''' </summary>
        Public MyDP As New DetectionPath
        Public MyDPsection As New DetectionPath
        ' This Item is shut in 
        Public ListOfInactiveStages As New List(Of Integer)
        ''' <summary>
        ''' Written to XML as an ARGB integer and restored with Color.FromArgb.
        ''' </summary>
        Public MyColor As Color = Drawing.Color.LightGray
        Public HasInstallDate As Boolean
        Public DateInstalled As Date

        Public HasRemoveDate As Boolean
        Public DateRemoved As Date

        ''' <summary>
        ''' Per-stage overrides, searched after the point's own list by the
        ''' ReturnItemLinePointStageProperties family.
        ''' </summary>
        Public StageProperties As New List(Of ItemStageProperties)
        Public GeoSectionTag As String


        ' GETTING VALUES FROM EMBANKMENTS
        Public SettlementAnalysisType As Integer = SettlementType_FromStageProp
        Public Const SettlementType_FromStageProp = 0
        Public Const SettlementType_From2DDesignSections = 1
        Public Const SettlementType_Ignored = 2

        ''' <summary>
        ''' True draws a new segment tag; False leaves TAG empty so copy or load code can set it.
        ''' </summary>
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag = True Then Me.TAG = UtilityNetworkTagManager.GetNextItemLineSegmentTag()
        End Sub
        ''' <summary>
        ''' Replaces all points with new ones at the given project coordinates (N1), each drawing a
        ''' new point tag and carrying SEC_TAG. UseSameSection is forced to True, so every point
        ''' then resolves to the segment's section.
        ''' </summary>
        Public Sub SetFromListOfProjectNodes(ByRef N As List(Of NODE), ByRef SEC_TAG As String)
            Dim LT As New List(Of ItemLinePoint)
            Items.Clear()
            UseSameSection = True
            SECTION_TAG = SEC_TAG

            For Each V In N
                Dim W As New ItemLinePoint(True)
                W.N1.x = V.X
                W.N1.y = V.Y
                W.N1.z = V.Z
                W.SECTION_TAG = SEC_TAG
                Items.Add(W)
            Next
        End Sub


        ''' <summary>
        ''' Same as SetFromListOfProjectNodes but fills the GLOB coordinates, leaving each N1 at its
        ''' default. Length, station and crossing queries use N1, so they do not see these
        ''' positions.
        ''' </summary>
        Public Sub SetFromListOfLatLongNodes(ByRef N As List(Of NODE), ByRef SEC_TAG As String)
            Dim LT As New List(Of ItemLinePoint)
            Items.Clear()
            UseSameSection = True
            SECTION_TAG = SEC_TAG

            For Each V In N
                Dim W As New ItemLinePoint(True)
                W.GLOB.x = V.X
                W.GLOB.y = V.Y
                W.GLOB.z = V.Z
                W.SECTION_TAG = SEC_TAG
                Items.Add(W)
            Next
        End Sub

        ''' <summary>
        ''' Deep-copies into v. Points are recreated and copied, and stage properties are cloned.
        ''' ListOfInactiveStages and SettlementAnalysisType are not transferred by this method.
        ''' </summary>
        Public Sub CopyTo(ByVal CopyTag As Boolean, ByRef v As ItemLineSegment)
            v.NAME = Me.NAME
            If CopyTag = True Then v.TAG = Me.TAG
            v.UseSameSection = Me.UseSameSection
            v.SECTION_TAG = Me.SECTION_TAG
            v.Items.Clear()
            For Each V1 In Me.Items
                Dim V2 As New ItemLinePoint(False)

                V1.CopyTo(CopyTag, V2)
                v.Items.Add(V2)
            Next
            v.MyColor = Me.MyColor
            v.HasInstallDate = Me.HasInstallDate
            v.HasRemoveDate = Me.HasRemoveDate
            v.DateInstalled = Me.DateInstalled
            v.DateRemoved = Me.DateRemoved
            v.StageProperties = ItemStageProperties.CloneList(Me.StageProperties)
            v.GeoSectionTag = Me.GeoSectionTag


        End Sub

        ''' <summary>
        ''' Returns a new segment whose points and stage properties are cloned and whose
        ''' inactive-stage list is copied. The TAG is carried over only when CopyTag is True.
        ''' </summary>
        Public Function Clone(ByVal CopyTag As Boolean)
            Dim MyClone As New ItemLineSegment(False)
            MyClone.NAME = Me.NAME
            If CopyTag = True Then MyClone.TAG = Me.TAG
            MyClone.UseSameSection = Me.UseSameSection
            MyClone.SECTION_TAG = Me.SECTION_TAG

            For Each MyItem In Items
                MyClone.Items.Add(MyItem.Clone(CopyTag))
            Next
            If Me.ListOfInactiveStages Is Nothing = False Then MyClone.ListOfInactiveStages.AddRange(Me.ListOfInactiveStages)

            MyClone.MyColor = Me.MyColor
            MyClone.HasInstallDate = Me.HasInstallDate
            MyClone.HasRemoveDate = Me.HasRemoveDate
            MyClone.DateInstalled = Me.DateInstalled
            MyClone.DateRemoved = Me.DateRemoved
            MyClone.StageProperties = ItemStageProperties.CloneList(Me.StageProperties)
            MyClone.SettlementAnalysisType = Me.SettlementAnalysisType
            Return MyClone

        End Function
        ''' <summary>
        ''' Element names written here must match the Select Case in ReadXML. Points go out as
        ''' ItemLinePoint elements, dates as OLE Automation doubles, and colour as ARGB.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("ItemLineSegment")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", Me.NAME)
            w.WriteElementString("TAG", Me.TAG)
            w.WriteElementString("SECTION_TAG", Me.SECTION_TAG)
            w.WriteElementString("UseSameSection", Me.UseSameSection)
            w.WriteElementString("UseLongitudeLatitude", Me.UseLongitudeLatitude)


            For Each v In Me.Items
                v.WriteToXML(w, "Points")
            Next

            w.WriteElementString("MyColor", Me.MyColor.ToArgb)

            Call MOD_XML.WriteIntegerListToXML(w, "InactiveStages", Me.ListOfInactiveStages, "ALL")
            w.WriteElementString("HasInstallDate", Me.HasInstallDate)
            w.WriteElementString("HasRemoveDate", Me.HasRemoveDate)
            w.WriteElementString("DateInstalled", Me.DateInstalled.ToOADate)
            w.WriteElementString("DateRemoved", Me.DateRemoved.ToOADate)
            w.WriteElementString("GeoSectionTag", Me.GeoSectionTag)
            w.WriteElementString("SettlementAnalysisType", Me.SettlementAnalysisType)
            Call ItemStageProperties.WriteXMLlist(w, Me.StageProperties, GENNAME:="StageProperties")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears points and inactive stages, then applies child elements in any order.
        ''' StageProperties is replaced by a new list when its element is present. Other fields keep
        ''' their values when their elements are missing.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            Call Me.Items.Clear()
            Call Me.ListOfInactiveStages.Clear()

            For Each c As Xml.XmlNode In wl
                Dim s As String = c.LocalName

                Dim MyKey As Integer
                Select Case s
                    Case "NAME"
                        Me.NAME = CStr(c.InnerText)

                    Case "TAG"
                        Me.TAG = CStr(c.InnerText)

                    Case "SECTION_TAG"
                        Me.SECTION_TAG = CStr(c.InnerText)

                    Case "UseSameSection"
                        Me.UseSameSection = CBool(c.InnerText)

                    Case "UseLongitudeLatitude"
                        Me.UseLongitudeLatitude = CBool(c.InnerText)

                    Case "MyColor"
                        MyKey = CInt(c.InnerText)
                        Me.MyColor = Color.FromArgb(MyKey)

                    Case "ItemLinePoint"

                        Dim P As New ItemLinePoint(False)
                        P.ReadFromXML(c.ChildNodes)
                        Me.Items.Add(P)

                    Case "InactiveStages"
                        Call MOD_XML.ReadIntegerListFromXML(c, Me.ListOfInactiveStages)


                    Case "HasInstallDate"
                        Me.HasInstallDate = CBool(c.InnerText)
                    Case "HasRemoveDate"
                        Me.HasRemoveDate = CBool(c.InnerText)

                    Case "DateInstalled"
                        ' Implicit String-to-Double conversion follows the current culture, the
                        ' same conversion that wrote the value. FromOADate then restores the date,
                        ' with 0 giving the OLE base date.
                        Dim DVal As Double = c.InnerText
                        Me.DateInstalled = DateTime.FromOADate(DVal)

                    Case "DateRemoved"
                        Dim DVal As Double = c.InnerText
                        Me.DateRemoved = DateTime.FromOADate(DVal)

                    Case "SettlementAnalysisType"
                        Me.SettlementAnalysisType = c.InnerText


                    Case "StageProperties"
                        Call ItemStageProperties.ReadXMLlist(c.ChildNodes, Me.StageProperties)
                    Case "GeoSectionTag"
                        Me.GeoSectionTag = c.InnerText

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Builds an oriented, scaled tunnel cross-section at every point. Headings between
        ''' consecutive points are turned a quarter turn to get section directions. Interior points
        ''' use the bisector of the two adjacent directions and are widened by 1/|cos(half the
        ''' turn)|, capped at 2. Segments with fewer than two points only get their SECTION_TAG set.
        ''' </summary>
        Public Sub SetFromTunnelSection(ByRef T As TunnelSection, ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection))
            Me.SECTION_TAG = T.Tag
            Dim ns As Integer = Me.Items.Count
            If ns <= 1 Then Exit Sub
            Dim TI As New TunnelInstance
            ' The tunnel regions are generated once here and then positioned at each point.
            Call TI.GenerateRegions(T, MyI, Linings)

            Dim ANGdeg As New List(Of Double)
            Dim ANGrad As Double
            Dim i As Integer = -1
            For i = 0 To Me.Items.Count - 2
                ' Angles are normalized into 0 to 2π. The final heading is added a second time
                ' below so that the list has one entry per point.
                ANGrad = FindAnglefromX(Me.Items(i + 1).N1.x, Me.Items(i + 1).N1.y, Me.Items(i).N1.x, Me.Items(i).N1.y)
                If ANGrad < 0 Then ANGrad = 2 * pi + ANGrad
                ANGdeg.Add(ANGrad)
            Next
            ANGdeg.Add(ANGrad)

            Dim DIR_PrevSectonInbound As New List(Of Double)
            Dim Dirr As New List(Of Double)
            ' Subtracting π/2 turns each heading a quarter turn to give the direction the section
            ' faces, normalized again into 0 to 2π.
            Dim addVar As Double = -pi / 2
            For i = 0 To ANGdeg.Count - 1
                ANGrad = ANGdeg(i) + addVar
                If ANGrad < 0 Then ANGrad = 2 * pi + ANGrad
                Dirr.Add(ANGrad)
            Next

            ' The first and last points take their own direction unchanged; only interior points
            ' are bisected.
            DIR_PrevSectonInbound.Add(Dirr(0))
            For i = 1 To Dirr.Count - 2
                Dim iPrev As Integer = i - 1
                Dim Q As Double = GetAngleFromVectors(Dirr(iPrev), Dirr(i))
                ANGrad = Q

                Dim AngleDiff As Double = 0.5 * ANGrad
                ' Example: a 90° turn gives AngleDiff 45°, cos 0.707 and SCLX 1.414. A 150° turn
                ' gives cos 75° = 0.259, so the value 3.86 is cut to 2.
                Me.Items(i).SCLX = 1 / Math.Abs(Math.Cos(AngleDiff))
                If Me.Items(i).SCLX > 2 Then
                    Me.Items(i).SCLX = 2
                End If
                ' The bisector lies half the turn past the previous direction and is wrapped back
                ' into 0 to 2π.
                Dim ReverseDirection As Double = Dirr(iPrev) + AngleDiff
                If ReverseDirection < 0 Then
                    ReverseDirection = 2 * pi + ReverseDirection
                End If
                If ReverseDirection > 2 * pi Then
                    ReverseDirection = ReverseDirection - 2 * pi
                End If

                DIR_PrevSectonInbound.Add(ReverseDirection)
            Next

            Dim LL As Integer = Dirr.Count - 1
            DIR_PrevSectonInbound.Add(Dirr(LL))

            Dim CRTLIST As New List(Of Integer)
            ' Region types 3 and 2 of the tunnel instance are excluded from each point's sections.
            CRTLIST.Add(3) ' FUEL
            CRTLIST.Add(2) ' FUEL

            i = -1
            ' Each point's DIR becomes the unit vector of its section direction in plan (z = 0).
            ' The positioned sections use it.
            For Each it In Items
                i = i + 1
                it.DIR.x = Math.Cos(DIR_PrevSectonInbound(i))
                it.DIR.y = Math.Sin(DIR_PrevSectonInbound(i))
                it.DIR.z = 0
                it.SetSectionFromTunnelInstance(TI, CRTLIST)
            Next

        End Sub
        ''' <summary>
        ''' Embankment form of SetFromTunnelSection. Interior directions come from the angle of the
        ''' summed unit headings, which gives the bisector without wrap handling. Interior SCLX is
        ''' 1/|cos(half the heading change)| with no cap. Each point gets a trapezoid of fixed
        ''' height 15 from the template. Fewer than two points only sets SECTION_TAG.
        ''' </summary>
        Public Sub SetFromEmbankmentSection(ByRef T As EmbankmentTemplate, ByRef MyI As ProjectInformation)
            Me.SECTION_TAG = T.TAG
            Dim ns As Integer = Me.Items.Count
            If ns <= 1 Then Exit Sub

            Dim ANGdeg As New List(Of Double)
            Dim ANGrad As Double
            Dim i As Integer = -1
            For i = 0 To Me.Items.Count - 2
                ANGrad = FindAnglefromX(Me.Items(i + 1).N1.x, Me.Items(i + 1).N1.y, Me.Items(i).N1.x, Me.Items(i).N1.y)
                ANGdeg.Add(ANGrad)
            Next
            ANGdeg.Add(ANGrad)
            Dim DIR_PrevSectonInbound As New List(Of Double)
            Dim addVar As Double = -pi / 2
            DIR_PrevSectonInbound.Add(ANGdeg(0) + addVar)

            Dim VER As Double
            Dim DIST As Double
            Dim CORD As Double
            For i = 1 To ANGdeg.Count - 2
                Dim AveAngle As Double = 0.5 * (ANGdeg(i) + ANGdeg(i - 1)) + addVar

                Dim AngleDiff As Double = 0.5 * (ANGdeg(i) - ANGdeg(i - 1))

                Me.Items(i).SCLX = 1 / Math.Abs(Math.Cos(AngleDiff))

                ' Adding the two unit heading vectors gives a vector along the bisector; for
                ' headings 0 and 90° it is (1,1), at 45°.
                VER = Math.Cos(ANGdeg(i)) + Math.Cos(ANGdeg(i - 1))
                CORD = Math.Sin(ANGdeg(i)) + Math.Sin(ANGdeg(i - 1))
                DIST = Math.Sqrt(VER ^ 2 + CORD ^ 2)
                Dim BSECDIR As Double = FindAnglefromX(VER, CORD, 0, 0) + addVar

                DIR_PrevSectonInbound.Add(BSECDIR)
            Next

            Dim LL As Integer = ANGdeg.Count - 1
            DIR_PrevSectonInbound.Add(ANGdeg(LL) + addVar)

            Dim CRTLIST As New List(Of Integer)
            CRTLIST.Add(3) ' FUEL
            CRTLIST.Add(2) ' FUEL

            i = -1
            Dim TTH As Double = 15
            For Each it In Items
                i = i + 1
                it.DIR.x = Math.Cos(DIR_PrevSectonInbound(i))
                it.DIR.y = Math.Sin(DIR_PrevSectonInbound(i))
                it.DIR.z = 0
                it.SetSectionFromEmbankmentTemplate(T, TTH)
            Next

        End Sub
        ''' <summary>
        ''' A stage listed in ListOfInactiveStages always makes the segment inactive. Otherwise the
        ''' latest defined active state at or before MyN decides, and any state above zero (Active
        ''' or PartialPercent) counts as active. No defined state at all counts as active. A segment
        ''' whose first defined state is an activation at a later stage counts as inactive until
        ''' that stage.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean

            If Me.ListOfInactiveStages.Contains(MyN) = True Then Return False
            Dim ItemStage As ItemStageProperties
            ItemStage = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(Me.StageProperties, MyN)
            If ItemStage Is Nothing = True Then
                Return True
            Else
                If ItemStage.StageActiveState > 0 Then
                    Return True

                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' True only when the segment and both given end points are active at stage MyN.
        ''' </summary>
        Public Function IsActiveGeneral(ByRef MyN As Integer, ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint) As Boolean
            Dim isline As Boolean
            isline = Me.IsActive(MyN)
            If isline = False Then Return False
            Dim tp1 As Boolean
            Dim tp2 As Boolean

            tp1 = t1.IsActive(MyN)
            tp2 = t2.IsActive(MyN)
            If tp1 = False Or tp2 = False Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Removes each stage from MyN1 to MyN2 inclusive from the inactive list; if MyN1 &gt; MyN2
        ''' nothing happens.
        ''' </summary>
        Public Sub ActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For i = MyN1 To MyN2
                If Me.ListOfInactiveStages.Contains(i) = True Then
                    Me.ListOfInactiveStages.Remove(i)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Adds each stage from MyN1 to MyN2 inclusive that is not already listed, so the list
        ''' never holds duplicates from this method.
        ''' </summary>
        Public Sub DeactivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For i = MyN1 To MyN2
                If Me.ListOfInactiveStages.Contains(i) = False Then
                    Me.ListOfInactiveStages.Add(i)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Example: the point has entries for stages 2 and 6, and the segment has one for stage 4.
        ''' A query for stage 5 returns the point's stage-2 entry, because the point's list is
        ''' searched first. A query for stage 1 falls through to the segment list, finds nothing,
        ''' and returns Nothing.
        ''' </summary>
        Public Function ReturnItemLinePointStageProperties(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            ' return an Item that has the highest number less than or equal to the passed stage
            Dim FoundItem As ItemStageProperties
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyond(itm.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem
            ' if not then search the NET
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyond(Me.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem

            Return Nothing
        End Function
        ''' <summary>
        ''' Same fallback from point to segment, but only entries with UseVolumeLoss set are
        ''' considered.
        ''' </summary>
        Public Function ReturnItemLinePointStagePropertiesWithSpecifiedVolumeLoss(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            ' return an Item that has the highest number less than the passed stage but with HasVolume loss as True
            Dim FoundItem As ItemStageProperties
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithVolumeLoss(itm.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem
            ' if not then search the NET
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithVolumeLoss(Me.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem

            Return Nothing
        End Function
        ''' <summary>
        ''' Same fallback, restricted to entries with HasConsolidationTime set.
        ''' </summary>
        Public Function ReturnItemLinePointStagePropertiesWithSpecifiedConsolidationTime(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            ' return an Item that has the highest number less than the passed stage but with consolidation time defined
            Dim FoundItem As ItemStageProperties
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithConsolidationTime(itm.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem
            ' if not then search the NET
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithConsolidationTime(Me.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem

            Return Nothing
        End Function
        ''' <summary>
        ''' Same fallback, restricted to entries whose DrainageMode is Drained.
        ''' </summary>
        Public Function ReturnItemLinePointStagePropertiesWithSpecifiedDrawDownConditions(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            ' return an Item that has the highest number less than the passed stage but with drained conditions
            Dim FoundItem As ItemStageProperties
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithDrawDown(itm.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem
            ' if not then search the NET
            FoundItem = ItemStageProperties.ReturnItemFromStageAndBeyondWithDrawDown(Me.StageProperties, MyN)
            If FoundItem Is Nothing = False Then Return FoundItem

            Return Nothing
        End Function

        ''' <summary>
        ''' Tests the line N1–N2 against each consecutive pair of points in plan. Fewer than two
        ''' points yields an empty list.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLine(ByRef N1 As NODE, ByRef N2 As NODE) As List(Of NODE)
            Dim LP As New List(Of NODE)
            If Me.Items.Count > 1 Then
                For i = 1 To Me.Items.Count - 1
                    Dim IP As New NODE
                    If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Me.Items(i - 1).N1), scNodeCLtoNode(Me.Items(i).N1), IP) Then
                        LP.Add(IP)
                    End If

                Next
            End If
            Return LP
        End Function
        Public Function ListOfIntersectionPointsWithLineWithItemList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef ItmList As List(Of Integer)) As List(Of NODE)
            Dim LP As New List(Of NODE)
            If Me.Items.Count > 1 Then
                For i = 1 To Me.Items.Count - 1
                    Dim IP As New NODE
                    If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Me.Items(i - 1).N1), scNodeCLtoNode(Me.Items(i).N1), IP) Then

                        ' Elevation at the crossing is interpolated by plan distance along the
                        ' sub-segment: with ends at z 10 and 20, plan length 8 and the crossing 2
                        ' from the start, z = 10 + 10·2/8 = 12.5.
                        IP.Z = Me.Items(i - 1).N1.z + (Me.Items(i).N1.z - Me.Items(i - 1).N1.z) *
                            Me.DistanceNodeToScNodePlan(IP, Me.Items(i - 1).N1) / Me.DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)

                        LP.Add(IP)
                        ItmList.Add(i - 1)
                    End If

                Next
            End If
            Return LP
        End Function
        ''' <summary>
        ''' Like the method above, but a crossing is kept only when |sin| of the angle at the
        ''' crossing, measured from N1 to the sub-segment start, exceeds |sin(THETARADlimit)|. With
        ''' a 30° limit (sine 0.5), a 90° crossing is kept and a 20° or 160° crossing (sine 0.342)
        ''' is dropped. Because sine is used, an angle and its supplement are treated alike.
        ''' </summary>
        Public Function ListOfIntersectionPointsWithLineWithItemListWithThetaLimit(ByRef N1 As NODE, ByRef N2 As NODE, ByRef ItmList As List(Of Integer), ByRef THETARADlimit As Double) As List(Of NODE)
            Dim LP As New List(Of NODE)
            If Me.Items.Count > 1 Then
                For i = 1 To Me.Items.Count - 1
                    Dim IP As New NODE
                    Dim Tht As Double
                    If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Me.Items(i - 1).N1), scNodeCLtoNode(Me.Items(i).N1), IP) = True Then
                        Tht = FindAngle_From3Points(N1, IP, scNodeCLtoNode(Me.Items(i - 1).N1))
                        If Math.Abs(Math.Sin(Tht)) > Math.Abs(Math.Sin(THETARADlimit)) Then

                            IP.Z = Me.Items(i - 1).N1.z + (Me.Items(i).N1.z - Me.Items(i - 1).N1.z) *
                                Me.DistanceNodeToScNodePlan(IP, Me.Items(i - 1).N1) / Me.DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)

                            LP.Add(IP)
                            ItmList.Add(i - 1)
                        End If

                    End If

                Next
            End If
            Return LP
        End Function

        ''' <summary>
        ''' Horizontal distance only; z is ignored in every length and station calculation of this
        ''' class.
        ''' </summary>
        Private Function DistanceNodeToScNodePlan(ByRef nD As NODE, ByRef sN As sNodeCl) As Double
            Return Math.Sqrt((nD.X - sN.x) ^ 2 + (nD.Y - sN.y) ^ 2)
        End Function
        Private Function DistanceNodeToScNodePlan(ByRef nD As sNodeCl, ByRef sN As sNodeCl) As Double
            Return Math.Sqrt((nD.x - sN.x) ^ 2 + (nD.y - sN.y) ^ 2)
        End Function

        ''' <summary>
        ''' Copies the coordinates into a new NODE so the shared segment-intersection routine can
        ''' take them.
        ''' </summary>
        Public Function scNodeCLtoNode(ByRef n As sNodeCl) As NODE
            Dim G As New NODE
            G.X = n.x
            G.Y = n.y
            G.Z = n.z
            Return G
        End Function
        ''' <summary>
        ''' Returns the segment's tag when UseSameSection is set, otherwise the point's own tag. An
        ''' index out of range returns an empty string.
        ''' </summary>
        Public Function GetSectionTagAtItemPoint(ByRef iP As Integer) As String
            If Me.UseSameSection = True Then Return Me.SECTION_TAG
            If iP < 0 Or iP > (Me.Items.Count - 1) Then
                Return ""
            Else
                Return Me.Items(iP).SECTION_TAG
            End If

        End Function
        ''' <summary>
        ''' Sum of horizontal distances between consecutive points; zero for fewer than two points.
        ''' </summary>
        Public Function GetPlanLength() As Double
            Dim MyLength As Double
            If Me.Items.Count > 1 Then
                For i = 1 To Me.Items.Count - 1
                    MyLength = MyLength + DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)
                Next
            End If
            Return MyLength
        End Function
        ''' <summary>
        ''' Plan length from the first point to point iPT. iPT 0 gives 0, and iPT must not exceed
        ''' the last index.
        ''' </summary>
        Public Function GetPlanLengthAtPointIndex(ByRef iPT As Integer) As Double
            Dim MyLength As Double
            If Me.Items.Count > 1 Then
                For i = 1 To iPT
                    MyLength = MyLength + DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)
                Next
            End If
            Return MyLength
        End Function

        ''' <summary>
        ''' Finds the point at plan distance LPOS along the polyline by walking cumulative lengths
        ''' and interpolating x, y and z in the first sub-segment that reaches LPOS. iPOS receives
        ''' that sub-segment's start index. Example: points (0,0,0), (3,4,10), (3,10,10) with LPOS 7
        ''' give (3,6,10) and iPOS 1. A distance beyond the total length returns Nothing, and a
        ''' negative one extrapolates back along the first sub-segment.
        ''' </summary>
        Public Function GetNodeAtStation(ByRef LPOS As Double, ByRef iPOS As Integer) As sNodeCl
            Dim MyLength As Double, MyLength0 As Double
            If Me.Items.Count <= 1 Then Return Nothing

            For i = 1 To Me.Items.Count - 1
                MyLength = MyLength + DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)

                If LPOS <= MyLength Then
                    Dim D11 As Double = LPOS - MyLength0
                    Dim D22 As Double = DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)

                    Dim DX As Double = Me.Items(i - 1).N1.x + (Me.Items(i).N1.x - Me.Items(i - 1).N1.x) * D11 / D22
                    Dim DY As Double = Me.Items(i - 1).N1.y + (Me.Items(i).N1.y - Me.Items(i - 1).N1.y) * D11 / D22
                    Dim dZ As Double = Me.Items(i - 1).N1.z + (Me.Items(i).N1.z - Me.Items(i - 1).N1.z) * D11 / D22
                    Dim POS As New sNodeCl
                    POS.x = DX
                    POS.y = DY
                    POS.z = dZ
                    iPOS = i - 1
                    Return POS
                End If
                MyLength0 = MyLength
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same station search as GetNodeAtStation, but returns a new untagged point whose
        ''' position, DIR and both scales are linearly interpolated between the two bounding points.
        ''' DIR is blended component by component and not rescaled to unit length.
        ''' </summary>
        Public Function GetItemLinePointBasicDimensionsAtStation(ByRef LPOS As Double, ByRef iPOS As Integer) As ItemLinePoint
            Dim MyLength As Double, MyLength0 As Double
            If Me.Items.Count <= 1 Then Return Nothing

            For i = 1 To Me.Items.Count - 1
                MyLength = MyLength + DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)
                If LPOS <= MyLength Then
                    Dim D11 As Double = LPOS - MyLength0
                    Dim D22 As Double = DistanceNodeToScNodePlan(Me.Items(i).N1, Me.Items(i - 1).N1)

                    Dim DX As Double = Me.Items(i - 1).N1.x + (Me.Items(i).N1.x - Me.Items(i - 1).N1.x) * D11 / D22
                    Dim DY As Double = Me.Items(i - 1).N1.y + (Me.Items(i).N1.y - Me.Items(i - 1).N1.y) * D11 / D22
                    Dim dZ As Double = Me.Items(i - 1).N1.z + (Me.Items(i).N1.z - Me.Items(i - 1).N1.z) * D11 / D22
                    Dim POS As New sNodeCl
                    POS.x = DX
                    POS.y = DY
                    POS.z = dZ
                    iPOS = i - 1
                    Dim ITM As New ItemLinePoint(False)
                    ITM.N1 = POS.clone
                    ITM.DIR.x = Me.Items(i - 1).DIR.x + (Me.Items(i).DIR.x - Me.Items(i - 1).DIR.x) * D11 / D22
                    ITM.DIR.y = Me.Items(i - 1).DIR.y + (Me.Items(i).DIR.y - Me.Items(i - 1).DIR.y) * D11 / D22
                    ITM.DIR.z = Me.Items(i - 1).DIR.z + (Me.Items(i).DIR.z - Me.Items(i - 1).DIR.z) * D11 / D22
                    ITM.SCLX = Me.Items(i - 1).SCLX + (Me.Items(i).SCLX - Me.Items(i - 1).SCLX) * D11 / D22
                    ITM.SCLY = Me.Items(i - 1).SCLY + (Me.Items(i).SCLY - Me.Items(i - 1).SCLY) * D11 / D22
                    Return ITM

                End If
                MyLength0 = MyLength
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Copies each point's N1 into a new Node3D in point order, for use as an alignment
        ''' polyline.
        ''' </summary>
        Public Function ReturnNodeList() As List(Of Node3D)
            Dim NL As New List(Of Node3D)

            For Each V In Me.Items
                Dim W As Node3D
                W = New Node3D
                W.X = V.N1.x
                W.Y = V.N1.y
                W.Z = V.N1.z
                NL.Add(W)
            Next
            Return NL
        End Function
        ''' <summary>
        ''' Delegates to SubwayAlignment to find the station of nInter projected onto the polyline
        ''' v; this segment's own points are not used.
        ''' </summary>
        Public Function GetStationXposAtnode(ByRef nInter As Node3D, ByRef v As List(Of Node3D)) As Double
            Return SubwayAlignment.GetNodeStationAtProjectionGeneral(nInter, v)
        End Function
    End Class


    ''' <summary>
    ''' One point of a utility line. It holds project (N1) and global (GLOB) coordinates, a section
    ''' direction, width and height scales, the positioned cross-sections built for it, and its own
    ''' stage overrides.
    ''' </summary>
    Public Class ItemLinePoint
        Public Name As String
        Public TAG As String

        'ItemLinePoint
        Public N1 As New sNodeCl
        Public GLOB As New sNodeCl
        Public SECTION_TAG As String
        ' Radius
        Public R As Double
        ''' <summary>
        ''' Width scale applied when positioning sections; set from the bend at this point by the
        ''' segment's section builders.
        ''' </summary>
        Public SCLX As Double = 1
        Public SCLY As Double = 1
        ''' <summary>
        ''' Section-facing direction in plan; the segment's section builders overwrite the
        ''' constructor default with a unit vector.
        ''' </summary>
        Public DIR As New sNodeCl
        Public Sections As New List(Of SectionForExtraction)

        ' Stage variables
        Public StageProperties As New List(Of ItemStageProperties)

        ''' <summary>
        ''' True draws a new point tag from the shared counter.
        ''' </summary>
        Public Sub New(ByVal SetTag As Boolean)
            DIR.x = 1
            DIR.y = 1
            If SetTag = True Then Me.TAG = UtilityNetworkTagManager.GetNextItemLinePointTag()
        End Sub

        ''' <summary>
        ''' Copies every field into v except Sections, which must be rebuilt from a section source.
        ''' N1, GLOB and DIR are cloned, and TAG is carried over only when CopyTag is True.
        ''' </summary>
        Public Sub CopyTo(ByVal CopyTag As Boolean, ByRef v As ItemLinePoint)
            If CopyTag = True Then v.TAG = Me.TAG Else
            v.Name = Me.Name
            v.N1 = Me.N1.clone
            v.GLOB = Me.GLOB.clone
            v.SECTION_TAG = Me.SECTION_TAG
            v.R = Me.R
            v.SCLX = Me.SCLX
            v.SCLY = Me.SCLY
            v.DIR = Me.DIR.clone
            v.StageProperties = ItemStageProperties.CloneList(Me.StageProperties)
        End Sub
        ''' <summary>
        ''' Returns a new untagged point holding the same copied fields as CopyTo. Sections are not
        ''' cloned.
        ''' </summary>
        Public Function Clone(ByVal CopyTag As Boolean) As ItemLinePoint
            Dim MyClone As New ItemLinePoint(False)
            If CopyTag = True Then MyClone.TAG = Me.TAG Else
            MyClone.Name = Me.Name
            MyClone.N1 = Me.N1.clone
            MyClone.GLOB = Me.GLOB.clone
            MyClone.SECTION_TAG = Me.SECTION_TAG
            MyClone.R = Me.R
            MyClone.SCLX = Me.SCLX
            MyClone.SCLY = Me.SCLY
            MyClone.DIR = Me.DIR.clone
            MyClone.StageProperties = ItemStageProperties.CloneList(Me.StageProperties)
            Return MyClone
        End Function
        ''' <summary>
        ''' Writes scalar fields, the three coordinate sets as child elements, each positioned
        ''' section, and the stage list. ReadFromXML matches these element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("ItemLinePoint")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", Me.Name)
            w.WriteElementString("TAG", Me.TAG)
            w.WriteElementString("SECTION_TAG", Me.SECTION_TAG)

            w.WriteElementString("R", Me.R)
            w.WriteElementString("SCLX", Me.SCLX)
            w.WriteElementString("SCLY", Me.SCLY)


            Call WriteNodeCLtoXML(w, "N1", Me.N1)
            Call WriteNodeCLtoXML(w, "GLOB", Me.GLOB)
            Call WriteNodeCLtoXML(w, "DIR", Me.DIR)

            Dim i As Integer
            i = -1
            For Each v In Me.Sections
                i = i + 1
                v.WriteToXML(w, i, "Section")
            Next
            Call ItemStageProperties.WriteXMLlist(w, Me.StageProperties, "StageProperties")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears sections and applies child elements in any order. StageProperties is replaced
        ''' when its element is present, and missing fields keep their values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            Call Me.Sections.Clear()
            For Each c As Xml.XmlNode In xl
                Dim s As String = c.LocalName

                Select Case s
                    Case "NAME"
                        Me.Name = c.InnerText

                    Case "TAG"
                        Me.TAG = CStr(c.InnerText)

                    Case "SECTION_TAG"
                        Me.SECTION_TAG = CStr(c.InnerText)

                    Case "R"
                        Me.R = CDbl(c.InnerText)

                    Case "SCLX"
                        Me.SCLX = CDbl(c.InnerText)

                    Case "SCLY"
                        Me.SCLY = CDbl(c.InnerText)

                    Case "N1"
                        Call ReadNodeCLFromXml(c.ChildNodes, Me.N1)

                    Case "GLOB"
                        Call ReadNodeCLFromXml(c.ChildNodes, Me.GLOB)
                    Case "DIR"
                        Call ReadNodeCLFromXml(c.ChildNodes, Me.DIR)


                    Case "Section"
                        Dim P As New SectionForExtraction
                        Call P.ReadXML(c.ChildNodes)
                        Me.Sections.Add(P)

                    Case "StageProperties"
                        Call ItemStageProperties.ReadXMLlist(c.ChildNodes, Me.StageProperties)


                End Select
            Next
        End Sub

        ''' <summary>
        ''' The ID attribute is the node's name, or "PT" when the name is empty; ReadNodeCLFromXml
        ''' ignores it and reads only x, y and z.
        ''' </summary>
        Public Sub WriteNodeCLtoXML(ByRef w As System.Xml.XmlWriter, ByRef GEN_NAME As String, ByRef nv As sNodeCl)
            w.WriteStartElement(GEN_NAME)
            Dim ActualNAme As String = "PT"
            If nv.name <> "" Then ActualNAme = nv.name
            w.WriteAttributeString("ID", ActualNAme)
            w.WriteElementString("x", nv.x)
            w.WriteElementString("y", nv.y)
            w.WriteElementString("z", nv.z)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Sets only the coordinates whose elements are present, leaving the others as they were.
        ''' </summary>
        Public Sub ReadNodeCLFromXml(ByRef xl As Xml.XmlNodeList, ByRef nv As sNodeCl)

            For Each c As Xml.XmlNode In xl
                Dim s As String = c.LocalName

                Select Case s
                    Case "x"
                        nv.x = CDbl(c.InnerText)
                    Case "y"
                        nv.y = CDbl(c.InnerText)
                    Case "z"
                        nv.z = CDbl(c.InnerText)


                End Select

            Next
        End Sub
        ''' <summary>
        ''' Rebuilds this point's sections from every region model of the tunnel instance, skipping
        ''' region types in ExcludeTypeList. Nothing means nothing is skipped. Each outer boundary
        ''' and cut is placed with this point's position, DIR and scales.
        ''' </summary>
        Public Sub SetSectionFromTunnelInstance(ByRef T As TunnelInstance, ByVal ExcludeTypeList As List(Of Integer))
            Me.Sections.Clear()
            If ExcludeTypeList Is Nothing = True Then

                For Each REG In T.Models
                    Dim S As New SectionForExtraction
                    S.Type = REG.Type
                    S.MatIndex = REG.MatIndex
                    S.outer.GenerateAndPosition(REG.outer, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)
                    For Each v In REG.Cuts
                        Dim U As New PerimeterLine3D

                        U.GenerateAndPosition(v, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)
                        S.Cuts.Add(U)
                    Next
                    Me.Sections.Add(S)

                Next
            Else
                For Each REG In T.Models
                    If ExcludeTypeList.Contains(REG.Type) = False Then
                        Dim S As New SectionForExtraction
                        S.Type = REG.Type
                        S.MatIndex = REG.MatIndex
                        S.outer.GenerateAndPosition(REG.outer, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)
                        For Each v In REG.Cuts
                            Dim U As New PerimeterLine3D

                            U.GenerateAndPosition(v, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)
                            S.Cuts.Add(U)
                        Next
                        Me.Sections.Add(S)
                    End If
                Next

            End If

        End Sub
        ''' <summary>
        ''' Returns the stored outer perimeter, not a copy, of the section with the longest outer
        ''' perimeter; ties keep the first. With no sections, or when no length is above zero, it
        ''' returns Nothing.
        ''' </summary>
        Public Function ReturnOuterCutSectionClone() As PerimeterLine3D
            Dim Ln As New List(Of Double)
            For Each v In Me.Sections
                Ln.Add(v.outer.ReturnPerimeterLength(True))
            Next
            Dim iMax As Integer = -1
            Dim bMax As Double
            For i = 0 To Ln.Count - 1
                If Ln(i) > bMax Then
                    iMax = i
                    bMax = Ln(i)
                End If
            Next

            If iMax >= 0 Then Return Me.Sections(iMax).outer


            Return Nothing
        End Function

        ''' <summary>
        ''' Point-level activity using only the point's stage list, with the same rules as the
        ''' segment's IsActive apart from the inactive-stage list.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean


            Dim ItemStage As ItemStageProperties
            ItemStage = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(Me.StageProperties, MyN)
            If ItemStage Is Nothing = True Then
                Return True
            Else
                If ItemStage.StageActiveState > 0 Then
                    Return True

                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a closed trapezoid hanging below the point: a top of TOP_WIDTH, and sides running
        ''' down to depth H at the left slope ratio on both sides. Example: width 10, H 15 and slope
        ''' 2:1 give Q = 5, s = 35 and corners (-35,-15), (-5,0), (5,0), (35,-15). The outline is
        ''' then placed with the point's position, DIR and scales as the only section.
        ''' </summary>
        Public Sub SetSectionFromEmbankmentTemplate(ByRef T As EmbankmentTemplate, ByRef H As Double)
            Me.Sections.Clear()

            Dim MyPeri As New PerimeterLine
            Dim Q As Double = T.TOP_WIDTH / 2
            Dim s As Double
            s = Q + H * T.SLOPE_LEFT_H / T.SLOPE_LEFT_V

            MyPeri.pt.Add(New Dpoint With {.X = -s, .Y = -H})

            MyPeri.pt.Add(New Dpoint With {.X = -Q, .Y = 0})
            MyPeri.pt.Add(New Dpoint With {.X = Q, .Y = 0})
            MyPeri.pt.Add(New Dpoint With {.X = s, .Y = -H})
            MyPeri.pt.Add(New Dpoint With {.X = -s, .Y = -H})

            Dim P3 As New PerimeterLine3D
            P3.GenerateAndPosition(MyPeri, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)

            Dim S1 As New SectionForExtraction
            S1.outer.GenerateAndPosition(MyPeri, Me.N1.y, Me.DIR, Me.N1, Me.SCLX, Me.SCLY)
            Me.Sections.Add(S1)
        End Sub

    End Class
    ''' <summary>
    ''' Settings that take effect from stage MyN onward: activity, volume loss, consolidation time,
    ''' permeability and drainage. The shared Return functions pick, from a list, the latest entry
    ''' at or before a stage that defines the wanted setting.
    ''' </summary>
    Public Class ItemStageProperties
        Public MyN As Integer
        Public UseVolumeLoss As Boolean
        Public VolumeLossPercent As Double

        ' active state for the object
        Public StageActiveState As Integer = StageActiveState_NotSpecified
        Public Const StageActiveState_NotSpecified = -1
        Public Const StageActiveState_Inactive = 0
        Public Const StageActiveState_Active = 1
        Public Const StageActiveState_PartialPercent = 2
        ''' <summary>
        ''' Stored and serialized next to StageActiveState; the activity checks in this module
        ''' compare only the state code.
        ''' </summary>
        Public PercentActive As Double = 100

        ' if true consolidation for the particular time frame is defined 
        Public HasConsolidationTime As Boolean
        Public TotalConsolidationTime As Double = 2500

        ' if true permeability could be changed for a particular item
        Public HasPermeability As Boolean
        Public Permeability As Double = 1.0E-10

        ' drain ?
        Public DrainageMode As Integer = DrainageMode_NotDefined
        Public Const DrainageMode_NotDefined = -1
        Public Const DrainageMode_Drained = 0
        Public Const DrainageMode_Sealed = 1

        Public DrainagePercent As Double = 100


        ''' <summary>
        ''' Deep-copies each entry. A list that is Nothing stays Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of ItemStageProperties)) As List(Of ItemStageProperties)
            If L Is Nothing = True Then Return Nothing
            Dim CL As New List(Of ItemStageProperties)
            For Each v In L
                CL.Add(v.Clone())
            Next
            Return CL
        End Function
        Public Function Clone() As ItemStageProperties
            Dim V As New ItemStageProperties
            V.MyN = Me.MyN
            V.UseVolumeLoss = Me.UseVolumeLoss
            V.VolumeLossPercent = Me.VolumeLossPercent
            V.PercentActive = Me.PercentActive

            V.StageActiveState = Me.StageActiveState

            V.HasConsolidationTime = Me.HasConsolidationTime
            V.TotalConsolidationTime = Me.TotalConsolidationTime

            V.HasPermeability = Me.HasPermeability
            V.Permeability = Me.Permeability

            V.DrainageMode = Me.DrainageMode
            V.DrainagePercent = Me.DrainagePercent

            Return V
        End Function
        ''' <summary>
        ''' Writes a wrapper element with ID "list" even when L is Nothing, so ReadXMLlist always
        ''' yields a list on reload. Entries take their list index as ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of ItemStageProperties), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")

            If L Is Nothing = False Then
                Dim i As Integer = -1

                For Each v In L
                    i = i + 1
                    v.WriteToXML(w, "ItemStageProperties", i)
                Next
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Always replaces L with a new list, so callers' existing entries are discarded; only
        ''' ItemStageProperties children are read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of ItemStageProperties))
            L = New List(Of ItemStageProperties)
            For Each c As Xml.XmlNode In wn
                Dim s As String = c.LocalName
                Debug.Print(s)

                If s = "ItemStageProperties" Then

                    Dim P As New ItemStageProperties
                    P.ReadXML(c.ChildNodes)
                    L.Add(P)

                End If
            Next
        End Sub
        ''' <summary>
        ''' DrainageMode is written under the element name TreatAsDrained, and ReadXML maps that
        ''' name back to DrainageMode.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("MyN", MyN)

            w.WriteElementString("UseVolumeLoss", UseVolumeLoss)
            w.WriteElementString("VolumeLossPercent", VolumeLossPercent)
            w.WriteElementString("StageActiveState", StageActiveState)
            w.WriteElementString("PercentActive", PercentActive)

            w.WriteElementString("HasConsolidationTime", HasConsolidationTime)
            w.WriteElementString("TotalConsolidationTime", TotalConsolidationTime)

            w.WriteElementString("HasPermeability", HasPermeability)
            w.WriteElementString("Permeability", Permeability)

            w.WriteElementString("DrainagePercent", DrainagePercent)
            w.WriteElementString("TreatAsDrained", DrainageMode)


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Applies child elements in any order; missing ones keep the defaults set at construction,
        ''' such as 2500 for consolidation time and 100 for percentages.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each c As Xml.XmlNode In wn
                Dim s As String = c.LocalName

                Debug.Print(s)
                Select Case s
                    Case "MyN"
                        MyN = CInt(c.InnerText)

                    Case "UseVolumeLoss"
                        UseVolumeLoss = CBool(c.InnerText)

                    Case "VolumeLossPercent"
                        VolumeLossPercent = CDbl(c.InnerText)

                    Case "StageActiveState"
                        StageActiveState = CInt(c.InnerText)

                    Case "PercentActive"
                        PercentActive = CDbl(c.InnerText)

                    Case "HasConsolidationTime"
                        HasConsolidationTime = CBool(c.InnerText)

                    Case "TotalConsolidationTime"
                        TotalConsolidationTime = CDbl(c.InnerText)

                    Case "HasPermeability"
                        HasPermeability = CBool(c.InnerText)

                    Case "Permeability"
                        Permeability = CDbl(c.InnerText)

                    Case "DrainagePercent"
                        DrainagePercent = CDbl(c.InnerText)
                    Case "TreatAsDrained"
                        DrainageMode = CInt(c.InnerText)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Picks the entry with the highest MyN not above the given stage; with equal MyN the later
        ''' entry in the list wins because of the &gt;= test. Since the running best starts at -1,
        ''' only stage numbers of -1 or more can match. Example: entries at 1, 4, 4 and 9 queried at
        ''' 5 return the second entry at 4.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyond(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next
            If iFound >= 0 Then
                Return L(iFound)
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Same selection as ReturnItemFromStageAndBeyond, considering only entries with
        ''' UseVolumeLoss set.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyondWithVolumeLoss(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN And L(i).UseVolumeLoss = True Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next
            If iFound >= 0 Then
                Return L(iFound)
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Volume loss counts only when UseVolumeLoss is set; otherwise 0 is returned, whatever
        ''' percentage is stored.
        ''' </summary>
        Public Function ReturnVolumelossPercent() As Double

            If UseVolumeLoss = True Then
                Return Me.VolumeLossPercent

            End If
            Return 0
        End Function
        ''' <summary>
        ''' First looks for the latest entry at or before MyN whose state is defined (0 or more). If
        ''' there is none, it returns an Inactive clone of the first later entry in list order that
        ''' is Active or partial, so an object first switched on at stage 5 reads as inactive at
        ''' stage 3. The stored entry is not changed.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyondWithDefinedActiveState(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties


            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            'Indicates whether items have been deactivated beyond the named stage
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN And L(i).StageActiveState >= 0 Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next

            If iFound >= 0 Then
                Return L(iFound)
            Else
                For i = 0 To L.Count - 1
                    If L(i).MyN > MyN And L(i).StageActiveState > 0 Then
                        Dim MyClone = L(i).Clone
                        MyClone.StageActiveState = ItemStageProperties.StageActiveState_Inactive
                        Return MyClone
                    End If
                Next

                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Latest entry at or before MyN with HasConsolidationTime set, or Nothing.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyondWithConsolidationTime(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties


            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN And L(i).HasConsolidationTime = True Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next

            If iFound >= 0 Then
                Return L(iFound)

            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Latest entry at or before MyN with HasPermeability set, or Nothing.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyondWithPermeability(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties


            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN And L(i).HasPermeability = True Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next

            If iFound >= 0 Then
                Return L(iFound)

            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the overriding permeability for stage MyN, or BasePermeability when no entry up
        ''' to that stage defines one.
        ''' </summary>
        Public Shared Function ReturnPermeability(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer, ByRef BasePermeability As Double) As Double
            Dim Q As ItemStageProperties = ReturnItemFromStageAndBeyondWithPermeability(L, MyN)
            If Q Is Nothing = True Then
                Return BasePermeability
            End If
            Return Q.Permeability
        End Function

        ''' <summary>
        ''' Latest entry at or before MyN whose mode is Drained; Sealed and undefined entries are
        ''' skipped, so a later Sealed entry does not hide an earlier Drained one.
        ''' </summary>
        Public Shared Function ReturnItemFromStageAndBeyondWithDrawDown(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties


            If L Is Nothing = True Then Return Nothing
            Dim iFound As Integer = -1
            Dim MyNval As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyN <= MyN And L(i).DrainageMode = ItemStageProperties.DrainageMode_Drained Then
                    If L(i).MyN >= MyNval Then
                        MyNval = L(i).MyN
                        iFound = i
                    End If
                End If
            Next

            If iFound >= 0 Then
                Return L(iFound)

            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the DrainagePercent of that drained entry, or BaseDrawDown when none applies.
        ''' </summary>
        Public Shared Function ReturnDrawDownPercentage(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer, ByRef BaseDrawDown As Double) As Double
            Dim Q As ItemStageProperties = ReturnItemFromStageAndBeyondWithDrawDown(L, MyN)
            If Q Is Nothing = True Then
                Return BaseDrawDown
            End If
            Return Q.DrainagePercent
        End Function
    End Class
    ''' <summary>
    ''' Crossing record built by the network intersection queries: ItemIndex is the caller-supplied
    ''' index, and Itms holds per-segment crossing details. GeoSectionTag is copied from the crossed
    ''' segment when that tag is not empty.
    ''' </summary>
    Public Class UtilityIntersectionTemp
        Public ItemIndex As Integer
        Public Itms As New List(Of UtilityItemSegInter)
        Public GeoSectionTag As String

        ''' <summary>
        ''' True when some record has the given caller index and contains an entry whose segment
        ''' index equals IsegInterToMatch. Nothing or an empty list gives False.
        ''' </summary>
        Public Shared Function ContainsMatch(ByRef ItemIndexToMatch As Integer, ByRef IsegInterToMatch As Integer, ByRef L As List(Of UtilityIntersectionTemp)) As Boolean
            If L Is Nothing = True Then Return False
            If L.Count = 0 Then Return False
            For Each v In L
                If v.ItemIndex = ItemIndexToMatch Then
                    For Each v1 In v.Itms
                        If v1.ItemIndex = IsegInterToMatch Then Return True
                    Next
                End If
            Next
            Return False
        End Function
    End Class
    ''' <summary>
    ''' Per-segment crossing detail: ItemIndex is the segment's position in its network, N the
    ''' crossing points, and Itms the matching sub-segment start indices.
    ''' </summary>
    Public Class UtilityItemSegInter
        Public ItemIndex As Integer
        Public N As New List(Of NODE)
        Public Itms As New List(Of Integer)
    End Class

End Module
