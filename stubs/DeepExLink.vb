' Stand-in for DeepExLink, the maker's project-link library: XML helpers over XmlSerializer, ListManager and the project-link model.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace DeepExLink.Utilities

    Public Class XML

        Public Shared Function ExportToXMLstring(obj As Object, omitDeclaration As Boolean) As String
            Return Serialize(obj, omitDeclaration, True)
        End Function

        Public Shared Function ExportToSingleLineXmlString(obj As Object) As String
            Return Serialize(obj, True, False)
        End Function

        ''' <summary>Nothing for an empty string or text that is not a serialised T.</summary>
        Public Shared Function ImportFromXMLString(Of T)(xmlString As String) As T
            If String.IsNullOrEmpty(xmlString) Then Return Nothing
            Try
                Using rd As New StringReader(xmlString)
                    Return CType(New XmlSerializer(GetType(T)).Deserialize(rd), T)
                End Using
            Catch ex As InvalidOperationException
                Return Nothing
            End Try
        End Function

        Public Shared Function CloneThroughSerialization(Of T)(obj As T) As T
            If obj Is Nothing Then Return Nothing
            Dim ser As New XmlSerializer(GetType(T))
            Using ms As New MemoryStream()
                ser.Serialize(ms, obj)
                ms.Position = 0
                Return CType(ser.Deserialize(ms), T)
            End Using
        End Function

        Private Shared Function Serialize(obj As Object, omitDeclaration As Boolean, indent As Boolean) As String
            If obj Is Nothing Then Return Nothing
            Dim settings As New XmlWriterSettings With {.OmitXmlDeclaration = omitDeclaration, .Indent = indent, .Encoding = New UTF8Encoding(False)}
            Dim sb As New StringBuilder()
            Using w = XmlWriter.Create(sb, settings)
                Dim ser As New XmlSerializer(obj.GetType())
                ser.Serialize(w, obj)
            End Using
            Return sb.ToString()
        End Function

    End Class

End Namespace

Namespace DeepExLink

    Public Interface ITagged
        Property Tag As String
    End Interface

    Public Class ListManager
        Public Shared Function GetListOfTags(Of T As ITagged)(items As List(Of T)) As List(Of String)
            Dim tags As New List(Of String)
            If items Is Nothing Then Return tags
            For Each it In items
                tags.Add(it.Tag)
            Next
            Return tags
        End Function
    End Class

    Public Class Vertex
        Public Property x As Double
        Public Property y As Double
        Public Property z As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.x = x : Me.y = y : Me.z = z
        End Sub

        Public Function Clone() As Vertex
            Return New Vertex(x, y, z)
        End Function

        Public Shared Operator +(a As Vertex, b As Vertex) As Vertex
            Return New Vertex(a.x + b.x, a.y + b.y, a.z + b.z)
        End Operator
    End Class

    ''' <summary>Placement of a segment or item: Position, and Rotation angles in radians (z about the vertical).</summary>
    Public Class Transform
        Public Property Position As New Vertex
        Public Property Rotation As New Vertex
    End Class

    ''' <summary>Wall section template: items name it by Tag; ReferencePoint is the item origin within the section.</summary>
    Public Class WallSectionDx
        Public Property Tag As String
        Public Property ReferencePoint As New Vertex
        ''' <summary>Distance between neighbouring items of this section.</summary>
        Public Property Spacing As Double

        ''' <summary>Templates known to the link, by Tag.</summary>
        Public Shared ReadOnly Templates As New Dictionary(Of String, WallSectionDx)

        Public Function GetReferencePoint() As Vertex
            Return ReferencePoint
        End Function

        ''' <summary>The registered template, or an empty one with that tag.</summary>
        Public Shared Function Find(tag As String) As WallSectionDx
            Dim s As WallSectionDx = Nothing
            If tag IsNot Nothing AndAlso Templates.TryGetValue(tag, s) Then Return s
            Return New WallSectionDx With {.Tag = tag}
        End Function
    End Class

    Public Class WallItemDx
        Implements ITagged

        Public Property Tag As String Implements ITagged.Tag
        Public Property Name As String
        Public Property Index As Integer
        Public Property Type As Integer
        Public Property SectionTag As String
        Public Property Transform As New Transform
        Public Property Dimension As New Vertex
        Public Property RelativePosition As New Vertex
        Public Property InitialOffsetFromReference As New Vertex
        Public Property isAlternate As Boolean
        Public Property isDisabled As Boolean
        Public Property isLast As Boolean
        Public Property isManuallyModified As Boolean
        Public Property isRelativeTo As Boolean
        Public Property RelativeItemTag As String
        Public Property LayerTag As String
        Public Property LocalIndex As Integer
        Public Property useLocalDef As Boolean
        ''' <summary>0 for the primary template of the section, above 0 for the secondary one.</summary>
        Public Property SingleTemplateIndex As Integer
        Public Property useAbsoluteElevation As Boolean

        Public Function GetSectionTag() As String
            Return SectionTag
        End Function

        Public Function GetWallSection() As WallSectionDx
            Return WallSectionDx.Find(SectionTag)
        End Function

        Public Function GetTemplateIndex() As Integer
            Return SingleTemplateIndex
        End Function

        Public Function isSecondary() As Boolean
            Return SingleTemplateIndex > 0
        End Function
    End Class

    ''' <summary>A bracing line attached to a wall segment.</summary>
    Public Class BraceLineDx
        Implements ITagged
        Public Property Tag As String Implements ITagged.Tag
        Public Property Name As String
    End Class

    ''' <summary>Names items from a prefix and a running number: prefix "P" and 3 give "P3".</summary>
    Public Class ItemKeyManager
        Public Property Prefix As String = ""

        Public Function getNameForIndex(index As Integer) As String
            Return Prefix & index.ToString()
        End Function
    End Class

    Public Class WallSegmentDx
        Implements ITagged

        Public Property Tag As String Implements ITagged.Tag
        Public Property Name As String
        Public Property Transform As New Transform
        ''' <summary>Plan length of the segment along its local x axis.</summary>
        Public Property Length As Double
        Public Property ItemList As New List(Of WallItemDx)
        Public Property BraceLines As New List(Of BraceLineDx)
        Public Property useSingleSection As Boolean
        Public Property SingleSectionTag As String
        Public Property itemKeyManager As New ItemKeyManager
        Public Property itemSecondaryKeyManager As New ItemKeyManager

        Public Function GetItemList() As List(Of WallItemDx)
            Return ItemList
        End Function

        ''' <summary>Local (x along the segment, y across, z up) to world: rotate by Rotation.z, then add Position.</summary>
        Public Function TransformLocalCoordsToWorld(local As Vertex) As Vertex
            Dim a As Double = Transform.Rotation.z
            Dim c As Double = Math.Cos(a), s As Double = Math.Sin(a)
            Return New Vertex(Transform.Position.x + local.x * c - local.y * s,
                              Transform.Position.y + local.x * s + local.y * c,
                              Transform.Position.z + local.z)
        End Function

        Public Sub SetSingleSection(sectionTag As String)
            useSingleSection = True
            SingleSectionTag = sectionTag
        End Sub

        Public Sub SetPrefixes(prefixMain As String, prefixSecondary As String)
            itemKeyManager.Prefix = prefixMain
            itemSecondaryKeyManager.Prefix = prefixSecondary
        End Sub

        Public Sub SortItemListByPosition()
            ItemList = ItemList.OrderBy(Function(i) i.Transform.Position.x).ToList()
        End Sub

        ''' <summary>Adds the line; with replaceExisting a line of the same Tag is taken out first.</summary>
        Public Sub AddBraceLine(line As BraceLineDx, replaceExisting As Boolean)
            If replaceExisting Then BraceLines.RemoveAll(Function(b) b.Tag = line.Tag)
            BraceLines.Add(line)
        End Sub

        ''' <summary>Fills the segment with items of the section, one every section spacing along Length.</summary>
        Public Sub AutoComplete(sectionTag As String, setFirst As Boolean, setLast As Boolean)
            FillItems(sectionTag, setFirst, setLast, Double.NaN)
        End Sub

        ''' <summary>As AutoComplete, with a secondary item (template 1) at offset after each primary one.</summary>
        Public Sub AutoComplete_DK(sectionTag As String, setFirst As Boolean, setLast As Boolean, offset As Double)
            FillItems(sectionTag, setFirst, setLast, offset)
        End Sub

        Private Sub FillItems(sectionTag As String, setFirst As Boolean, setLast As Boolean, offset As Double)
            ItemList.Clear()
            Dim spacing As Double = WallSectionDx.Find(sectionTag).Spacing
            If spacing <= 0 OrElse Length <= 0 Then Return
            Dim n As Integer = CInt(Math.Ceiling(Length / spacing - 0.000000001))
            Dim step0 As Double = Length / n
            For k = If(setFirst, 0, 1) To If(setLast, n, n - 1)
                AddItem(sectionTag, k * step0, 0, k = n)
                If Not Double.IsNaN(offset) AndAlso k < n Then AddItem(sectionTag, k * step0 + offset, 1, False)
            Next
        End Sub

        Private Sub AddItem(sectionTag As String, x As Double, template As Integer, last As Boolean)
            Dim it As New WallItemDx With {.SectionTag = sectionTag, .SingleTemplateIndex = template, .isLast = last, .Index = ItemList.Count, .LocalIndex = ItemList.Count}
            it.Tag = Tag & "_" & ItemList.Count
            it.Name = If(template = 0, itemKeyManager, itemSecondaryKeyManager).getNameForIndex(ItemList.Where(Function(i) i.SingleTemplateIndex = template).Count() + 1)
            it.Transform.Position.x = x
            ItemList.Add(it)
        End Sub

        ''' <summary>Copies the items and/or the placement of source; brace lines stay when keepBraceLines is set.</summary>
        Public Sub UpdatePropertiesFrom(source As WallSegmentDx, copyItems As Boolean, copyTransform As Boolean, keepBraceLines As Boolean)
            Name = source.Name
            useSingleSection = source.useSingleSection
            SingleSectionTag = source.SingleSectionTag
            itemKeyManager.Prefix = source.itemKeyManager.Prefix
            itemSecondaryKeyManager.Prefix = source.itemSecondaryKeyManager.Prefix
            If copyItems Then ItemList = New List(Of WallItemDx)(source.ItemList)
            If copyTransform Then
                Transform = source.Transform
                Length = source.Length
            End If
            If Not keepBraceLines Then BraceLines = New List(Of BraceLineDx)(source.BraceLines)
        End Sub
    End Class

    Public Class WallPerimeterDx
        Implements ITagged

        Public Property Tag As String Implements ITagged.Tag
        Public Property Name As String
        Public Property WallSegments As New List(Of WallSegmentDx)

        Public Sub AddSegment(seg As WallSegmentDx)
            WallSegments.Add(seg)
        End Sub

        ''' <summary>Replaces the segment of the same Tag; a new tag is added when addIfMissing.</summary>
        Public Sub UpdateSegment(seg As WallSegmentDx, addIfMissing As Boolean)
            Dim i As Integer = WallSegments.FindIndex(Function(s) s.Tag = seg.Tag)
            If i >= 0 Then
                WallSegments(i) = seg
            ElseIf addIfMissing Then
                WallSegments.Add(seg)
            End If
        End Sub

        ''' <summary>Removes the listed segments, or with keepListed all segments that are not listed.</summary>
        Public Sub RemoveSegmentsByList(tags As List(Of String), keepListed As Boolean)
            WallSegments.RemoveAll(Function(s) tags.Contains(s.Tag) <> keepListed)
        End Sub
    End Class

    ''' <summary>One linked model: wall perimeters and the exported supports, wales, buildings, footings and plate types.</summary>
    Public Class DeepExModel
        Public Property WallPerimeters As New List(Of WallPerimeterDx)
        Public Property Buildings As New List(Of Object)
        Public Property Supports As New List(Of Object)
        Public Property Wales As New List(Of Object)
        Public Property Footings As New List(Of Object)
        Public Property BearingPlateTypes As New List(Of Object)

        Public Function GetWallPerimeter(tag As String) As WallPerimeterDx
            Return WallPerimeters.Find(Function(p) p.Tag = tag)
        End Function

        Public Sub AddWallPerimeter(wp As WallPerimeterDx)
            WallPerimeters.Add(wp)
        End Sub

        Public Function FindSegmentByTag(tag As String) As WallSegmentDx
            For Each p In WallPerimeters
                Dim s = p.WallSegments.Find(Function(x) x.Tag = tag)
                If s IsNot Nothing Then Return s
            Next
            Return Nothing
        End Function

        ''' <summary>Returns the tag of the removed segment, or Nothing when no segment has it.</summary>
        Public Function RemoveSegmentByTag(tag As String) As String
            For Each p In WallPerimeters
                If p.WallSegments.RemoveAll(Function(x) x.Tag = tag) > 0 Then Return tag
            Next
            Return Nothing
        End Function

        Public Sub ResetBuildings()
            Buildings.Clear()
        End Sub
        Public Sub ResetSupports()
            Supports.Clear()
        End Sub
        Public Sub ResetWales()
            Wales.Clear()
        End Sub
        Public Sub ResetFootings()
            Footings.Clear()
        End Sub
        Public Sub ResetBearingPlateTypes()
            BearingPlateTypes.Clear()
        End Sub
    End Class

    ''' <summary>Project-wide records shared by the models.</summary>
    Public Class ProjectDB
        Public Property Nodes As New List(Of Vertex)

        Public Sub ResetNodes()
            Nodes.Clear()
        End Sub
    End Class

    Public Class DeepExProject
        Public Property GlobalProjectDB As New ProjectDB
        Public Property Models As New List(Of DeepExModel) From {New DeepExModel}
        Public Property CurrentModelIndex As Integer

        Public Function CurrentModel() As DeepExModel
            Return Models(CurrentModelIndex)
        End Function
    End Class

End Namespace
