Imports System.Xml
''' <summary>
''' Graphs of topographic measurement sets on the project plan: the connectors (set and group tags)
''' and their graph containers.
''' </summary>
Module MOD_TopoPointConnector

    ''' <summary>
    ''' Holds the topo graphs of the plan: RegenerateGraphFromMatchTopoConnector keeps MyGraphs(i)
    ''' as the graph of TopoContain.Items(i), padding MyGraphs with empty containers up to that
    ''' index.
    ''' </summary>
    Public Class TopoPointConnectorDS
        ''' <summary>Which results the plan shows (empty: no topo graphs).</summary>
        Public Shared ShowResult As New List(Of Integer)
        Public MyGraphs As New List(Of GraphContainer)
        Public TopoContain As New TopoPointConnectorContainer
        Public StoreGraphs As Boolean = True
    End Class

End Module

''' <summary>A topographic set (TAG_SET of group TAG_GROUP) linked to a graph.</summary>
Friend Class TopoPointConnectorItem
    Public TAG_SET As String = ""
    Public TAG_GROUP As String = ""
End Class

''' <summary>The topographic sets shown as graphs.</summary>
Friend Class TopoPointConnectorContainer
    Public Name As String = ""
    Public Items As New List(Of TopoPointConnectorItem)

    ''' <summary>
    ''' Linear search that needs both tags to match; with duplicate pairs the first index wins, and
    ''' -1 means no match.
    ''' </summary>
    Public Function GetTopoConnectorIndexFromMatch(ByVal TAG_SET As String, ByVal TAG_GROUP As String) As Integer
        For i = 0 To Items.Count - 1
            If Items(i).TAG_SET = TAG_SET AndAlso Items(i).TAG_GROUP = TAG_GROUP Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Example: on an empty list, ("S1", "G1") is appended and returns 0; a second call finds it
    ''' and returns 0 again without adding.
    ''' </summary>
    Public Function GetTopoConnectorIndexFromMatchOrAdd(ByVal TAG_SET As String, ByVal TAG_GROUP As String) As Integer
        Dim i As Integer = GetTopoConnectorIndexFromMatch(TAG_SET, TAG_GROUP)
        If i >= 0 Then Return i
        Items.Add(New TopoPointConnectorItem With {.TAG_SET = TAG_SET, .TAG_GROUP = TAG_GROUP})
        Return Items.Count - 1
    End Function
    ''' <summary>
    ''' Writes a GENNAME element with an ID attribute, a Name child and one Item per entry with the
    ''' tags as attributes, which is the child layout ReadXML expects.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", Name)
        For Each it In Items
            w.WriteStartElement("Item")
            w.WriteAttributeString("TAG_SET", it.TAG_SET)
            w.WriteAttributeString("TAG_GROUP", it.TAG_GROUP)
            w.WriteEndElement()
        Next
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Items is cleared first, so reading replaces the list. Name keeps its value when no Name node
    ''' is present, and an Item without either tag attribute throws a NullReferenceException.
    ''' </summary>
    Public Sub ReadXML(ByRef xl As XmlNodeList)
        Items.Clear()
        For Each x As XmlNode In xl
            Select Case x.LocalName
                Case "Name" : Name = x.InnerText
                Case "Item" : Items.Add(New TopoPointConnectorItem With {.TAG_SET = x.Attributes("TAG_SET").Value, .TAG_GROUP = x.Attributes("TAG_GROUP").Value})
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Each container is written as "Container" with its list position as ID. A Nothing list still
    ''' writes an empty GENNAME element.
    ''' </summary>
    Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of TopoPointConnectorContainer), ByVal GENNAME As String)
        w.WriteStartElement(GENNAME)
        If L IsNot Nothing Then
            For i = 0 To L.Count - 1
                L(i).WriteToXML(w, "Container", CStr(i))
            Next
        End If
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' L must already exist because it is cleared. IDs are not read, so document order alone sets
    ''' list order, and nodes other than Container are skipped.
    ''' </summary>
    Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef L As List(Of TopoPointConnectorContainer))
        L.Clear()
        For Each x As XmlNode In xl
            If x.LocalName = "Container" Then
                Dim c As New TopoPointConnectorContainer
                c.ReadXML(x.ChildNodes)
                L.Add(c)
            End If
        Next
    End Sub
End Class
